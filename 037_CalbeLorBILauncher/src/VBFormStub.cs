/*
 * Defines a form that the designer half sets up as a minimized tool window hidden from the
 * taskbar. Its only state is the window handle stored through VBFormHandle, and LaunchVBForm has
 * an empty body that subclasses may override.
 */
namespace CalbeLor.BILauncher
{
    using System;

    public partial class VBFormStub : System.Windows.Forms.Form
    {
        private IntPtr _vbFormHandle;

        /// <summary>
        /// The vbLauncher argument is neither used nor stored; construction only runs the designer
        /// layout.
        /// </summary>
        public VBFormStub(object vbLauncher)
        {

            this.InitializeComponent();
        }

        /// <summary>
        /// The Windows handle to the form launched in the VBActivator.
        /// </summary>
        public IntPtr VBFormHandle
        {
            get
            {
                return this._vbFormHandle;
            }
            set
            {
                this._vbFormHandle = value;
            }
        }

        public virtual void LaunchVBForm(string strName)
        {
          
        }
    }
}
