// Stand-in for the ERP desktop's menu-launch interfaces (type library sglaunch): the desktop
// hands a menu option's form name to the launcher registered for it, and gives the launcher
// itself (ILauncher) and the application objects.
namespace sglaunch
{
    public interface _ILaunch
    {
        object LaunchForm(ref string strName);
        void SetApplication(ref object objApplication);
        void SetLauncher(ref object objLauncher);
        void SetReportingApplication(ref object objApplication);
        void TerminateAll();
        void TerminateForm(ref string strName);
        object get_GetForm(ref string strName);
    }

    public interface ILaunch : _ILaunch
    {
    }

    public interface _ILaunch2 : _ILaunch
    {
        object LaunchForm(ref string strName, ref object varParameters);
    }

    public interface ILaunch2 : _ILaunch2, ILaunch
    {
    }

    /// <summary>The desktop's launcher, handed to each launch component.</summary>
    public interface ILauncher
    {
    }

    public interface ILauncher2 : ILauncher
    {
    }
}
