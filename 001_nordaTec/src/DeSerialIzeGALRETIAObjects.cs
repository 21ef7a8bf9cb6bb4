/*
 * Turns a JSON text into a CheckAlert, matching property names without regard to case, and records
 * the exception message instead of throwing when parsing fails.
 */
using System;
using System.IdentityModel.Tokens.Jwt;
using System.Text.Json;
using ctxCore.VehChk;

namespace nordaTec
{
    public class DeSerialIzeGALRETIAObjects
    {
        public CheckAlert GetVehChkAlert(string jsn)
        {
            try
            {
                var options = new JsonSerializerOptions();
                options.PropertyNameCaseInsensitive = true;
                return JsonSerializer.Deserialize<CheckAlert>(jsn, options);
            }
            catch (Exception ex)
            {
                // Callers see failure as a null result and read the reason from ErrorString, which
                // keeps the last message until the next failure.
                ErrorString = ex.Message;
                return null;
            }
        }
        public string ErrorString { get; set; } = "";
    }
}
