namespace ctxCore.Models
{
    /// <summary>
    /// Azure AD B2C sign-in settings served by the web API for a configuration key.
    /// </summary>
    public class B2CConfig
    {
        public virtual string ClientId { get; set; } = "";
        public virtual string SignUpSignInPolicyid { get; set; } = "";
    }
}
