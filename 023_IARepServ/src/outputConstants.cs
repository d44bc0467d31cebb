namespace IARepServ
{
	/// <summary>
	/// The output constants of the report-server dialogs. 022 imports their names
	/// (Report.MainMenu.vb:17, Imports IARepServ.outputConstants); none of them is read yet.
	/// </summary>
	public static class outputConstants
	{
	}
}
