/*
 * Checks that UserBuilder fills a user from the payload claims of an unsigned JWT id token.
 */
using nordaTec;

public class SignInTests
{
    /// <summary>
    /// Encodes JSON as base64url, the form JWT parts use: standard base64 with the '=' padding
    /// removed and '+' and '/' replaced by '-' and '_'.
    /// </summary>
    static string Part(string json) => Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(json)).TrimEnd('=').Replace('+', '-').Replace('/', '_');

    [Fact]
    public void UserIsBuiltFromTheIdTokenClaims()
    {
        // The header says alg none and the signature part is empty, so only the middle payload
        // carries data. sub maps to UserRef, name to DisplayName, the emails entry to Email, and
        // given_name and family_name to FirstName and Surname.
        var token = Part("{\"alg\":\"none\"}") + "." + Part("{\"sub\":\"u-1\",\"name\":\"Ann Lee\",\"emails\":[\"a@x.example\"],\"given_name\":\"Ann\",\"family_name\":\"Lee\"}") + ".";
        var u = new UserBuilder().BuildUser(token);
        Assert.Equal("u-1", u.UserRef);
        Assert.Equal("Ann Lee", u.DisplayName);
        Assert.Equal("a@x.example", u.Email);
        Assert.Equal("Ann", u.FirstName);
        Assert.Equal("Lee", u.Surname);
    }
}
