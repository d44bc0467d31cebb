// Stand-in for the admin framework's licensing library (Sage.MMSAdmin.Licensing). It always refuses:
// the site is not registered, no licence days are left and every code is rejected. It holds no licence
// file and no secrets, so the SQL login password it hands out is empty, and it keeps no session
// registry, so no user is ever seen active.
using System.Collections.Generic;

namespace Sage.MMSAdmin.Licensing
{
    public enum ValidationErrors
    {
        ValidCode = 0,
        NoCode = 1,
        InvalidCode = 2,
    }

    public enum UpdateErrors
    {
        Ok = 0,
        CheckSumNotValid = 1,
        CheckSumNotValidRefeshNecessary = 2,
        NotRegistered = 3,
    }

    public static class SvnTools
    {
        public static bool IsRegistered(string logonPath) { return false; }

        public static string GetPassword(string loginName) { return string.Empty; }

        public static ValidationErrors ValidateCode(string code)
        {
            return string.IsNullOrEmpty(code) ? ValidationErrors.NoCode : ValidationErrors.InvalidCode;
        }

        public static bool ValidateCodeBlock(string code) { return false; }

        public static UpdateErrors Update(string sourcePath, string targetPath, string enableString, ref int more)
        {
            more = 0;
            return UpdateErrors.NotRegistered;
        }

        public static string GetValidationErrorMessage(ValidationErrors error)
        {
            return error == ValidationErrors.NoCode ? "No licence code was entered." : "The licence code is not valid.";
        }

        public static string GetUpdateErrorMessage(UpdateErrors error)
        {
            return error == UpdateErrors.Ok ? string.Empty : "The site is not registered; the licence cannot be updated.";
        }

        public static List<int> ActiveUsers(List<int> candidates, string attachmentsPath) { return new List<int>(); }

        public static bool IsAnyActiveUser(List<int> userIds) { return false; }
    }

    public class LicensingInfo
    {
        public bool Registered { get; set; }
        public int LicenceDaysLeft { get; set; }

        public LicensingInfo()
        {
            Registered = SvnTools.IsRegistered(null);
            LicenceDaysLeft = DaysLeft();
        }

        public static int DaysLeft() { return 0; }
    }
}
