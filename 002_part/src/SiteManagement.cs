/*
 * Static helpers that reject incoming calls while the site is in admin mode, report restricted
 * mode and build a three-part version.
 */
using System;

using Sage.MMSAdmin.AdminAPI;

public class SiteManagement {
    public SiteManagement() {
    }

    public static void ValidateIncomingCall() {

        // A site in admin mode rejects the call through ResultException.Throw with the admin-mode
        // code.
        if (ServerConfigHelper.SiteInAdminMode())
            ResultException.Throw(ResultCode.SiteIsInAdminMode);


    }

    public static VersionInfo SiteProductVersion() {
        Version appVersion = Sage.MMSAdmin.Util.ProductVersion.CallerFileVersion();
        return new VersionInfo(appVersion.Major, appVersion.Minor, appVersion.Build);
    }

    public static bool SiteInRestrictedMode() {
        // Starts true, so if the admin-mode query throws, the error is logged and the site counts
        // as restricted.
        var isInRestrictedMode = true;
        try {
            if (!ServerConfigHelper.SiteInAdminMode())
                isInRestrictedMode = false;
        }
        catch (Exception ex) {
            Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
        }

        return isInRestrictedMode;
    }
}
