/*
 * Application class for the sample; its Info property builds assembly details from the running
 * assembly on every read.
 */
namespace ImageControls_Sample_Project
{
	public partial class Application : System.Windows.Application
	{
		public Application()
		{
		}

		internal Microsoft.VisualBasic.ApplicationServices.AssemblyInfo Info
		{
			[System.Diagnostics.DebuggerHidden]
			get
			{
				return new Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly());
			}
		}
	}
}
