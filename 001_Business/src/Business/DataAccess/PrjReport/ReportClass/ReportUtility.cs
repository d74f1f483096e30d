/*
 * Discovers report templates by loading every DLL in a folder and creating an instance of each
 * type whose direct base is ReportBase, passing the module as the sole constructor argument. Each
 * report is pointed at that folder, and the set is returned sorted by report name.
 */
using System;
using System.Reflection;
using System.IO;
namespace Business.DataAccess.PrjReport.ReportClass
{
	/// <summary>
	/// 报表管理
	/// </summary>
	public class ReportUtility
	{
		/// <summary>
		/// 获取模板列表
		/// </summary>
		/// <param name="startPath">路径</param>
		/// <param name="module">工程模块</param>
		public static ReportCollection GetReportList(string startPath,PrjModule module)
		{
			ReportCollection ret=new ReportCollection();
			object[] p=new object[1];
			p[0]=module;

			// A missing folder gives an empty collection rather than an error.
			if(!Directory.Exists(startPath))
				return ret;

			string[] fileArray =Directory.GetFiles(startPath,"*.dll");
			if(fileArray!=null)
			{
				for(int i=0;i<fileArray.Length ;i++)
					{
						try
						{
							Assembly DLLassembly=Assembly.LoadFrom(fileArray[i]);
							Type[] tArray =DLLassembly.GetTypes();
							Type tBase =Type.GetType("Business.DataAccess.PrjReport.ReportClass.ReportBase");
							foreach(Type t in tArray)
							{
								// Compares the type names of the direct base only, so a class
								// derived from another ReportBase subclass is not picked up.
								if(t.BaseType.ToString().Equals(tBase.ToString()))
								{
									try
									{
										object o=System.Activator.CreateInstance(t,p);
										if(o!=null)
										{
											((ReportBase)o).SetPath(startPath);
											ret.Add(o);
										}
									}
									catch(Exception ex)
									{
										System.Diagnostics.Debug.WriteLine(ex.Message);
									}
								}
							}//end foreach
						}
						catch(Exception ex)
						{
							// A DLL that fails to load or to list its types is skipped as a whole.
							System.Diagnostics.Debug.WriteLine(ex.Message);
						}//end try-catch
					}//end for
			}
			ret.Sort();
			return ret;
		}
	}

	public class ReportCollection:System.Collections.ArrayList
	{
		/// <summary>
		/// An out-of-range read returns null and an out-of-range write is ignored instead of
		/// throwing.
		/// </summary>
		public new ReportBase this[int index]
		{
			get
			{
				if(index<0 || index>=base.Count)
					return null;
				else
					return (ReportBase)base[index];
			}
			set
			{
				if(index<0 || index>=base.Count)
					return;
				base[index]=value;
			}
		}
	}
}
