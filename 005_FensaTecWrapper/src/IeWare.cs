#pragma warning disable 1591

namespace FensaTec.Wrapper
{
	using System.Runtime.InteropServices;
	using System;
	
	
	/// <summary>
	/// Dispatch interface for valbeRen Object
	/// </summary>
	[TypeLibType(4160)]
	[Guid("2D29D924-8B87-49F8-8F1E-16053A820548")]
	[ComImport()]
	public interface IeWare
	{
		
		/// <summary>
		/// Dispatch method GetBlock
		/// </summary>
		[DispId(1)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object GetBlock([In, MarshalAs(UnmanagedType.BStr)] string BlockName);
		
		/// <summary>
		/// Dispatch method CreateRecord
		/// </summary>
		[DispId(3)]
		[return: MarshalAs(UnmanagedType.Interface)]
		valbeRenRecord CreateRecord([In, MarshalAs(UnmanagedType.BStr)] string TableName, [Optional, In, MarshalAs(UnmanagedType.BStr)] string MachineName);
		
		/// <summary>
		/// Dispatch method FindRecord
		/// </summary>
		[DispId(4)]
		[return: MarshalAs(UnmanagedType.Interface)]
		valbeRenRecord FindRecord([In, MarshalAs(UnmanagedType.BStr)] string TableName, [In, MarshalAs(UnmanagedType.BStr)] string QueryString);
		
		/// <summary>
		/// Dispatch method CreateQueryObj
		/// </summary>
		[DispId(5)]
		[return: MarshalAs(UnmanagedType.Interface)]
		valbeRenQuery CreateQueryObj([In, MarshalAs(UnmanagedType.BStr)] string SQL, [Optional, In, MarshalAs(UnmanagedType.BStr)] string Database);
		
		/// <summary>
		/// Dispatch method GetTrans
		/// </summary>
		[DispId(102)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetTrans([In, MarshalAs(UnmanagedType.BStr)] string vFamily, [In, MarshalAs(UnmanagedType.BStr)] string vCaption);
		
		/// <summary>
		/// Dispatch method RefreshMetadata
		/// </summary>
		[DispId(66)]
		void RefreshMetadata([Optional, In, MarshalAs(UnmanagedType.BStr)] string Family, [Optional, In, MarshalAs(UnmanagedType.BStr)] string Database);
		
		/// <summary>
		/// Dispatch method CreateEntity
		/// </summary>
		[DispId(800)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object CreateEntity([In, MarshalAs(UnmanagedType.BStr)] string TableName);
		
		/// <summary>
		/// Dispatch method FindEntity
		/// </summary>
		[DispId(801)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object FindEntity([In, MarshalAs(UnmanagedType.BStr)] string TableName, [In, MarshalAs(UnmanagedType.BStr)] string FieldName, [In, MarshalAs(UnmanagedType.Struct)] object Value);
		
		/// <summary>
		/// Dispatch method CreateCustomRecord
		/// </summary>
		[DispId(36)]
		[return: MarshalAs(UnmanagedType.Interface)]
		valbeRenCustomRecord CreateCustomRecord([In, MarshalAs(UnmanagedType.BStr)] string Script, [In, MarshalAs(UnmanagedType.Struct)] object Context);
		
		/// <summary>
		/// Dispatch method BeginTrans
		/// </summary>
		[DispId(4129)]
		void BeginTrans([Optional, In, MarshalAs(UnmanagedType.BStr)] string Database);
		
		/// <summary>
		/// Dispatch method CommitTrans
		/// </summary>
		[DispId(4130)]
		void CommitTrans([Optional, In, MarshalAs(UnmanagedType.BStr)] string Database);
		
		/// <summary>
		/// Dispatch method RollBackTrans
		/// </summary>
		[DispId(4131)]
		void RollBackTrans([Optional, In, MarshalAs(UnmanagedType.BStr)] string Database);
		
		/// <summary>
		/// Dispatch method GetPage
		/// </summary>
		[DispId(62)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetPage([Optional, In, MarshalAs(UnmanagedType.BStr)] string GroupName);
		
		/// <summary>
		/// Dispatch method AddContent
		/// </summary>
		[DispId(72)]
		void AddContent([In, MarshalAs(UnmanagedType.BStr)] string Content);
		
		/// <summary>
		/// Dispatch method GetNextId
		/// </summary>
		[DispId(73)]
		int GetNextId([Optional, In, MarshalAs(UnmanagedType.BStr)] string ATableName, [Optional, In, MarshalAs(UnmanagedType.BStr)] string ADriver, [Optional, In, MarshalAs(UnmanagedType.BStr)] string AServer, [Optional, In, MarshalAs(UnmanagedType.BStr)] string ADatabaseName, [Optional, In, MarshalAs(UnmanagedType.BStr)] string ALogin, [Optional, In, MarshalAs(UnmanagedType.BStr)] string APassword);
	}
}
#pragma warning restore 1591
