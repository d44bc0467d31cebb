/*
 * Collects timestamped trace lines in a StringBuilder and returns them as one string. The
 * parameterless constructor records the current process and thread ids and writes a start header.
 * The capacity constructor does neither, so its lines carry ids of 0 and have no header. Dispose
 * and the finalizer drop the buffer, after which AddTrace does nothing and StackTrace returns an
 * empty string.
 */
using System;
using System.Text;

namespace FensaTec.Errors
{
	/// <summary>
	/// Summary description for SageStackTrace.
	/// </summary>
	public class SageStackTrace : IDisposable
	{
		private bool disposed = false;
		private StringBuilder stack = null;
		private int processId = 0;
		private int threadId = 0;
		
		public SageStackTrace()
		{
			stack = new StringBuilder();
			Initialize();
			stack.AppendLine("Start Trace: -------------------");
		}
		
		public SageStackTrace(int iCapacity)
		{
			stack = new StringBuilder(iCapacity);
			
		}
		
		~SageStackTrace()
		{
			if(stack != null)
			{
				stack = null;
			}
		}
		
		public string StackTrace
		{
			get
			{
				if (stack != null)
				{
					// Each read appends another end marker, so reading twice leaves two markers in
					// the buffer.
					stack.AppendLine("  ------------End Trace  ---------------");
					return stack.ToString();
				}
				
				else return string.Empty;
			}
		}
		
		protected bool Disposed
		{
			get{ return disposed; }
		}
		
		public void AddTrace(string message)
		{
			if(stack != null)
			{
				stack.AppendLine(DateTime.Now.ToString("MMM d yyyy HH:mm:ss.fff") + " " + processId.ToString() + "    " + threadId.ToString() + "   5 " + message);
			}
		}
		
		public void Dispose()
		{
			if(!this.disposed)
			{
				this.CleanUp();
				this.disposed = true;
				GC.SuppressFinalize(this);  
			}
		}
		
		protected virtual void CleanUp()
		{
			if(stack != null)
			{
				stack = null;
			}
		}
		
		private void Initialize()
		{
			System.Diagnostics.Process currentProcess = System.Diagnostics.Process.GetCurrentProcess();
			processId = currentProcess.Id;
			threadId =	System.Threading.Thread.CurrentThread.ManagedThreadId;
		}
	}
}
