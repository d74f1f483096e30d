/*
 * Builds one set of C1Command buttons and toolbars bound to the C1CommandHolder passed to the
 * constructor, which must be non-null because every configured command is registered with it.
 * InitializeUI configures each command and puts links to them on the grid, tree and report
 * toolbars. It records links under their Chinese text in LinksTable, adds a few commands to
 * CommandsTable, and then merges the grid and tree toolbars into COMM_GRIDTREETOOLBAR.
 * CustmerToolBar later assembles new toolbars from LinksTable keys. The SetContextMenu overloads
 * copy a toolbar's links into a context menu attached through the same holder.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using VbLibrary;
using System.Drawing;
using C1;
using C1.Win.C1Command;

namespace UI 
{
	/// <summary>
	/// 用于定义常用的工具条、菜单以及LINK
	/// </summary>
	public class UIElement
	{
		#region 常用的命令按钮
		/// <summary>
		/// Each instance creates its own commands; readonly fixes only the references, and their
		/// text, names and images are set in InitializeUI.
		/// </summary>
		public readonly C1Command	COMM_ADD						= new C1Command();
		public readonly C1Command	COMM_DELETE					= new C1Command();
		public readonly C1Command	COMM_COPY						= new C1Command();
		public readonly C1Command	COMM_CUT						= new C1Command();
		public readonly C1Command	COMM_PASTE					= new C1Command();
		public readonly C1Command	COMM_REPLACE				= new C1Command();
		public readonly C1Command	COMM_IMPORT					= new C1Command();
		public readonly C1Command	COMM_IMPORTOTHER		= new C1Command();
		public readonly C1Command	COMM_EXPORT					= new C1Command();
		public readonly C1Command	COMM_IMPORT_FROMBASERATION	= new C1Command();

		public readonly C1Command	COMM_TREE_INSERTBROTHER	= new C1Command();
		public readonly C1Command	COMM_TREE_INSERTSUBST		= new C1Command();
		public readonly C1Command	COMM_TREE_UPGRADE				= new C1Command();
		public readonly C1Command	COMM_TREE_DEGRADE				= new C1Command();
		public readonly C1Command	COMM_TREE_MOVEUP				= new C1Command();
		public readonly C1Command	COMM_TREE_MOVEDOWN			= new C1Command();

		public readonly C1Command	COMM_ANALYSE_PRICE	= new C1Command();
		public readonly C1Command	COMM_SUM						= new C1Command();

		public readonly C1CommandMenu	COMM_DRIVE_FEE		= new C1CommandMenu();
		public readonly C1Command		COMM_INSTFEE		= new C1Command();
		public readonly C1Command		COMM_IMPORT_MACHINE_NUM		= new C1Command();


		public readonly C1Command COMM_REPORTREBUILD		= new C1Command();
		public readonly C1Command COMM_REPORTSAVE			= new C1Command();
		public readonly C1Command COMM_RPORTOUTPUT			= new C1Command();
		public readonly C1Command COMM_REPORTSETPAGE		= new C1Command();
		public readonly C1Command COMM_REPORTPREVIEW		= new C1Command();
		public readonly C1Command COMM_REPORTSELECTION		= new C1Command();
		public readonly C1Command COMM_REPORTMODULE			= new C1Command();
		#endregion

		#region 常用的命令HASH

		//控制即将显示的工具条的快捷菜单的菜单项内容，除SEPARATE外，
		//其他都必须是经过UIELMENT.SETXXCOMMAND类引用的命令组件
		public readonly Hashtable LinksTable	= new Hashtable();
		/// <summary>
		/// Maps text to a command object; only 单价分析, 运杂费, 安装费 and 从定额导入 are added to it.
		/// </summary>
		public readonly Hashtable CommandsTable	= new Hashtable();

		#endregion

		#region 常用的菜单及工具条

		public readonly C1ToolBar	COMM_GRIDTOOLBAR	= new C1ToolBar();
		public readonly C1ToolBar	COMM_TREETOOLBAR	= new C1ToolBar();
		/// <summary>
		/// Not readonly: it stays null until InitializeUI assigns the merged grid and tree toolbar,
		/// and it remains null if Connect2ToolBar fails.
		/// </summary>
		public			C1ToolBar	COMM_GRIDTREETOOLBAR= null;
		public readonly C1ToolBar	COMM_REPORTTOOLBAR	= new C1ToolBar();
		#endregion

		/// <summary>
		/// Static, so every instance shares it; each InitializeUI call reassigns it from
		/// UIResource.ImageList.
		/// </summary>
		private static ImageList ImageList						= null;
		private C1CommandHolder m_Holder							= null;
		/// <summary>
		/// The null check comes before InitializeUI because that method adds commands to m_Holder.
		/// The three fixed toolbars get their holder only after InitializeUI returns, which is why
		/// the merged toolbar has its holder set inside InitializeUI instead.
		/// </summary>
		public UIElement(C1.Win.C1Command.C1CommandHolder holder)
		{
			string message	= Resource.Items["WAR_NEED_UPDATE"];

			if(holder	== null)
			{throw new Exception(Resource.Items["UIENUM_NEEDHOLDER"]);}
			m_Holder		= holder;
			
			InitializeUI();

			COMM_GRIDTOOLBAR.CommandHolder	= holder;
			COMM_GRIDTOOLBAR.Dock		= DockStyle.Top;

			COMM_TREETOOLBAR.CommandHolder	= holder;
			COMM_TREETOOLBAR.Dock		= DockStyle.Top;

			COMM_REPORTTOOLBAR.CommandHolder = holder;
			COMM_REPORTTOOLBAR.Dock			= DockStyle.Top;

		}
		private void InitializeUI()
		{
			ImageList = UIResource.ImageList;

			#region 常用的命令
			COMM_ADD.Text					= "添加";
			COMM_ADD.Name					= "添加";
			// Images are taken from the shared list by UIResourceIndex position, and each command
			// is registered with the holder right after it is configured.
			COMM_ADD.Image					= ImageList.Images[UIResourceIndex.Insert];
			m_Holder.Commands.Add(COMM_ADD);

			COMM_DELETE.Text				= "删除";
			COMM_DELETE.Name				= "删除";
			COMM_DELETE.Image				= ImageList.Images[UIResourceIndex.Delete];
			m_Holder.Commands.Add(COMM_DELETE);

			COMM_COPY.Text					= "复制";
			COMM_COPY.Name					= "复制";
			COMM_COPY.Image					= ImageList.Images[UIResourceIndex.Copy];
			m_Holder.Commands.Add(COMM_COPY);

			COMM_PASTE.Text					= "粘贴";
			COMM_PASTE.Name					= "粘贴";
			COMM_PASTE.Image				= ImageList.Images[UIResourceIndex.Paste];
			m_Holder.Commands.Add(COMM_PASTE);
			// Paste starts disabled; nothing in this class enables it.
			COMM_PASTE.Enabled				= false;

			COMM_REPLACE.Text				= "替换";
			COMM_REPLACE.Name				= "替换";
			COMM_REPLACE.Image				= ImageList.Images[UIResourceIndex.Replace];
			m_Holder.Commands.Add(COMM_REPLACE);

			COMM_IMPORT.Text				= "从文件导入";
			COMM_IMPORT.Name				= "从文件导入";
			COMM_IMPORT.Image				= ImageList.Images[UIResourceIndex.ImportFromFile];
			m_Holder.Commands.Add(COMM_IMPORT);
			
			COMM_IMPORTOTHER.Text			= "从其他项目导入";
			COMM_IMPORTOTHER.Text			= "从其他项目导入";
			COMM_IMPORTOTHER.Image			= ImageList.Images[UIResourceIndex.ImportFromOther];
			m_Holder.Commands.Add(COMM_IMPORTOTHER);

			COMM_EXPORT.Text				= "导出";
			COMM_EXPORT.Name				= "导出";
			COMM_EXPORT.Image				= ImageList.Images[UIResourceIndex.ExportToFile];
			m_Holder.Commands.Add(COMM_EXPORT);



			// One variable is reused for every link, but each assignment creates a new
			// C1CommandLink, so one command can sit on several toolbars. The tree toolbar's add
			// and delete links are not stored, so the 添加 and 删除 keys hold the grid toolbar's
			// links.
			C1CommandLink link				= null;

			link							= new C1CommandLink(COMM_ADD);
			link.ButtonLook					= ButtonLookFlags.Image;
			COMM_GRIDTOOLBAR.CommandLinks.Add(link);
			LinksTable["添加"]				= link;

			link							= new C1CommandLink(COMM_DELETE);
			link.ButtonLook					= ButtonLookFlags.Image;
			COMM_GRIDTOOLBAR.CommandLinks.Add(link);
			LinksTable["删除"]				= link;

			link							= new C1CommandLink(COMM_COPY);
			link.ButtonLook					= ButtonLookFlags.Image;
			COMM_GRIDTOOLBAR.CommandLinks.Add(link);
			LinksTable["复制"]				= link;

			link							= new C1CommandLink(COMM_PASTE);
			link.ButtonLook					= ButtonLookFlags.Image;
			COMM_GRIDTOOLBAR.CommandLinks.Add(link);
			LinksTable["粘贴"]				= link;

			// The replace link is stored but placed on no toolbar, so it shows only in toolbars
			// built by CustmerToolBar.
			link							= new C1CommandLink(COMM_REPLACE);
			link.ButtonLook					= ButtonLookFlags.Image;
			LinksTable["替换"]				= link;


			// A drop-down menu grouping the two import commands. It is registered with the holder
			// and shown on the grid toolbar as one image button, while its two inner links stay
			// reachable by their own keys.
			C1CommandMenu Import			= new C1CommandMenu();
			Import.Text						= "导入";
			Import.Image					= ImageList.Images[UIResourceIndex.ImportFromFile];

			link							= new C1CommandLink(COMM_IMPORT);
			link.ButtonLook					= ButtonLookFlags.Image;
			Import.CommandLinks.Add(link);
			LinksTable["从文件导入"]		= link;

			// Unlike the other links, this one keeps the default ButtonLook.
			link							= new C1CommandLink(COMM_IMPORTOTHER);
			Import.CommandLinks.Add(link);
			m_Holder.Commands.Add(Import);
			LinksTable["从其他项目导入"]	= link;

			link							= new C1CommandLink(Import);
			link.ButtonLook					= ButtonLookFlags.Image;
			COMM_GRIDTOOLBAR.CommandLinks.Add(link);
			LinksTable["导入"]				= link;

			link							= new C1CommandLink(COMM_EXPORT);
			link.ButtonLook					= ButtonLookFlags.Image;
			COMM_GRIDTOOLBAR.CommandLinks.Add(link);
			LinksTable["导出"]				= link;


			#endregion
			#region 树形表格命令
			COMM_TREE_INSERTBROTHER.Text		= "同级插入";
			COMM_TREE_INSERTBROTHER.Name		= "同级插入";
			COMM_TREE_INSERTBROTHER.Image		= ImageList.Images[UIResourceIndex.InsertSlib];
			m_Holder.Commands.Add(COMM_TREE_INSERTBROTHER);

			COMM_TREE_INSERTSUBST.Text			= "下级插入";
			COMM_TREE_INSERTSUBST.Name			= "下级插入";
			COMM_TREE_INSERTSUBST.Image			= ImageList.Images[UIResourceIndex.InsertSub];
			m_Holder.Commands.Add(COMM_TREE_INSERTSUBST);

			COMM_TREE_UPGRADE.Text				= "升级";
			COMM_TREE_UPGRADE.Name				= "升级";
			COMM_TREE_UPGRADE.Image				= ImageList.Images[UIResourceIndex.MoveLeft];
			m_Holder.Commands.Add(COMM_TREE_UPGRADE);

			COMM_TREE_DEGRADE.Text				= "降级";
			COMM_TREE_DEGRADE.Name				= "降级";
			COMM_TREE_DEGRADE.Image				= ImageList.Images[UIResourceIndex.MoveRight];
			m_Holder.Commands.Add(COMM_TREE_DEGRADE);

			COMM_TREE_MOVEUP.Text				= "上移";
			COMM_TREE_MOVEUP.Name				= "上移";
			COMM_TREE_MOVEUP.Image				= ImageList.Images[UIResourceIndex.MoveUp];
			m_Holder.Commands.Add(COMM_TREE_MOVEUP);

			COMM_TREE_MOVEDOWN.Text				= "下移";
			COMM_TREE_MOVEDOWN.Name				= "下移";
			COMM_TREE_MOVEDOWN.Image			= ImageList.Images[UIResourceIndex.MoveDown];
			m_Holder.Commands.Add(COMM_TREE_MOVEDOWN);


			link								= new C1CommandLink(COMM_ADD);
			link.ButtonLook						= ButtonLookFlags.Image;
			COMM_TREETOOLBAR.CommandLinks.Add(link);

			link								= new C1CommandLink(COMM_DELETE);
			link.ButtonLook						= ButtonLookFlags.Image;
			COMM_TREETOOLBAR.CommandLinks.Add(link);

			
			// Delimiter puts a separator before this button, splitting add and delete from the
			// tree commands.
			link								= new C1CommandLink(COMM_TREE_INSERTBROTHER);
			link.ButtonLook						= ButtonLookFlags.Image;
			link.Delimiter						= true;
			COMM_TREETOOLBAR.CommandLinks.Add(link);
			LinksTable["同级插入"]				= link;
			
			link								= new C1CommandLink(COMM_TREE_INSERTSUBST);
			link.ButtonLook						= ButtonLookFlags.Image;
			COMM_TREETOOLBAR.CommandLinks.Add(link);
			LinksTable["下级插入"]				= link;
			
			link								= new C1CommandLink(COMM_TREE_UPGRADE);
			link.ButtonLook						= ButtonLookFlags.Image;
			COMM_TREETOOLBAR.CommandLinks.Add(link);
			LinksTable["升级"]					= link;

			link								= new C1CommandLink(COMM_TREE_DEGRADE);
			link.ButtonLook						= ButtonLookFlags.Image;
			COMM_TREETOOLBAR.CommandLinks.Add(link);
			LinksTable["降级"]					= link;

			link								= new C1CommandLink(COMM_TREE_MOVEUP);
			link.ButtonLook						= ButtonLookFlags.Image;
			COMM_TREETOOLBAR.CommandLinks.Add(link);
			LinksTable["上移"]					= link;
			// Setting Delimiter after Add still takes effect because the toolbar holds this same
			// link object; the separator falls before 上移.
			link.Delimiter						= true;
			
			link								= new C1CommandLink(COMM_TREE_MOVEDOWN);
			link.ButtonLook						= ButtonLookFlags.Image;
			COMM_TREETOOLBAR.CommandLinks.Add(link);
			LinksTable["下移"]					= link;

			#endregion

			#region 报表命令
			COMM_REPORTMODULE.Text				= "模板管理";
			COMM_REPORTMODULE.Name				= "模板管理";
			COMM_REPORTMODULE.Image				= ImageList.Images[UIResourceIndex.EditCell];
			COMM_REPORTMODULE.ToolTipText		= "修改报表模板";
			m_Holder.Commands.Add(COMM_REPORTMODULE);

			COMM_REPORTPREVIEW.Text				= "预览";
			COMM_REPORTPREVIEW.Name				= "预览";
			COMM_REPORTPREVIEW.ToolTipText		= "打印及打印预览";
			COMM_REPORTPREVIEW.Image			= ImageList.Images[UIResourceIndex.Preview];
			m_Holder.Commands.Add(COMM_REPORTPREVIEW);

			COMM_REPORTREBUILD.Text				= "重新生成";
			COMM_REPORTREBUILD.Name				= "重新生成";
			COMM_REPORTREBUILD.Image			= ImageList.Images[UIResourceIndex.Refresh];
			m_Holder.Commands.Add(COMM_REPORTREBUILD);

			COMM_REPORTSAVE.Text				= "保存";
			// Report save and export use Names that differ from their Text, so export's Name 报表导出
			// differs from COMM_EXPORT's 导出 although both show 导出.
			COMM_REPORTSAVE.Name				= "报表保存";
			COMM_REPORTSAVE.Image				= ImageList.Images[UIResourceIndex.Save];
			m_Holder.Commands.Add(COMM_REPORTSAVE);

			COMM_REPORTSELECTION.Text			= "报表选项";
			COMM_REPORTSELECTION.Name			= "报表选项";
			COMM_REPORTSELECTION.Image			= ImageList.Images[UIResourceIndex.ReportOption];
			m_Holder.Commands.Add(COMM_REPORTSELECTION);

			COMM_REPORTSETPAGE.Text				= "页面设置";
			COMM_REPORTSETPAGE.Name				= "页面设置";
			COMM_REPORTSETPAGE.ToolTipText		= "设置当前报表的选项";
			COMM_REPORTSETPAGE.Image			= ImageList.Images[UIResourceIndex.PageSetup];
			m_Holder.Commands.Add(COMM_REPORTSETPAGE);

			COMM_RPORTOUTPUT.Text				= "导出";
			COMM_RPORTOUTPUT.Name				= "报表导出";
			COMM_RPORTOUTPUT.ToolTipText		= "导出为Excel文件";
			COMM_RPORTOUTPUT.Image				= ImageList.Images[UIResourceIndex.ExportToFile];
			m_Holder.Commands.Add(COMM_RPORTOUTPUT);


			// Buttons appear in the order their links are added here, not the order the commands
			// were configured. The delimiters on page setup and options split them into three
			// groups: rebuild, save, export; page setup, preview; options, templates.
			link								= new C1CommandLink(COMM_REPORTREBUILD);
			link.ButtonLook						= ButtonLookFlags.Image;
			COMM_REPORTTOOLBAR.CommandLinks.Add(link);

			link								= new C1CommandLink(COMM_REPORTSAVE);
			link.ButtonLook						= ButtonLookFlags.Image;
			COMM_REPORTTOOLBAR.CommandLinks.Add(link);

			link								= new C1CommandLink(COMM_RPORTOUTPUT);
			link.ButtonLook						= ButtonLookFlags.Image;
			COMM_REPORTTOOLBAR.CommandLinks.Add(link);

			link								= new C1CommandLink(COMM_REPORTSETPAGE);
			link.ButtonLook						= ButtonLookFlags.Image;
			COMM_REPORTTOOLBAR.CommandLinks.Add(link);
			link.Delimiter						= true;

			link								= new C1CommandLink(COMM_REPORTPREVIEW);
			link.ButtonLook						= ButtonLookFlags.Image;
			COMM_REPORTTOOLBAR.CommandLinks.Add(link);

			link								= new C1CommandLink(COMM_REPORTSELECTION);
			link.ButtonLook						= ButtonLookFlags.Image;
			COMM_REPORTTOOLBAR.CommandLinks.Add(link);
			link.Delimiter						= true;

			link								= new C1CommandLink(COMM_REPORTMODULE);
			link.ButtonLook						= ButtonLookFlags.Image;
			COMM_REPORTTOOLBAR.CommandLinks.Add(link);
			
			#endregion

			#region 概算表格命令
			COMM_ANALYSE_PRICE.Text		= "单价分析";
			COMM_ANALYSE_PRICE.Name		= "单价分析";
			COMM_ANALYSE_PRICE.Image	= ImageList.Images[UIResourceIndex.ComputeOne];
			m_Holder.Commands.Add(COMM_ANALYSE_PRICE);
			
			CommandsTable["单价分析"]			= COMM_ANALYSE_PRICE;
			// From here on, links are stored only in LinksTable and put on no fixed toolbar, so
			// these commands appear only through CustmerToolBar.
			link						= new C1CommandLink(COMM_ANALYSE_PRICE);
			link.ButtonLook				= ButtonLookFlags.Image;
			LinksTable["单价分析"]				= link;


			COMM_SUM.Text				= "汇总";
			COMM_SUM.Name				= "汇总";
			COMM_SUM.Image				= ImageList.Images[UIResourceIndex.zz_icon7];
			m_Holder.Commands.Add(COMM_SUM);

			link						= new C1CommandLink(COMM_SUM);
			link.ButtonLook				= ButtonLookFlags.Image;
			LinksTable["汇总"]			= link;
			// The separator is set on the stored link only; toolbars built from LinksTable do not
			// reuse this link object.
			link.Delimiter				= true;

			

			COMM_DRIVE_FEE.Text				= "运杂费";
			COMM_INSTFEE.Text				= "安装费";

			COMM_DRIVE_FEE.Image			= ImageList.Images[UIResourceIndex.Drive];
			COMM_INSTFEE.Image				= ImageList.Images[UIResourceIndex.Install];

			CommandsTable["运杂费"]			= COMM_DRIVE_FEE;
			CommandsTable["安装费"]			= COMM_INSTFEE;

			link						= new C1CommandLink(COMM_DRIVE_FEE);
			link.ButtonLook				= ButtonLookFlags.Image;
			LinksTable["运杂费"]				= link;

			link						= new C1CommandLink(COMM_INSTFEE);
			link.ButtonLook				= ButtonLookFlags.Image;
			LinksTable["安装费"]			= link;

			COMM_IMPORT_FROMBASERATION.Text		= "从定额导入";
			COMM_IMPORT_FROMBASERATION.Image	= ImageList.Images[UIResourceIndex.ImportRation];
			m_Holder.Commands.Add(COMM_IMPORT_FROMBASERATION);
			CommandsTable["从定额导入"]			= COMM_IMPORT_FROMBASERATION;
			
			link						= new C1CommandLink(COMM_IMPORT_FROMBASERATION);
			link.ButtonLook				= ButtonLookFlags.Image;
			LinksTable["从定额导入"]				= link;

			COMM_IMPORT_MACHINE_NUM.Text			= "导入系数";
			COMM_IMPORT_MACHINE_NUM.Image		= ImageList.Images[UIResourceIndex.ImportFromOther];
			link							= new C1CommandLink(COMM_IMPORT_MACHINE_NUM);
			link.ButtonLook					= ButtonLookFlags.Image;
			// The key differs from the command text 导入系数, so callers of CustmerToolBar must use
			// 导入机械系数.
			LinksTable["导入机械系数"]					= link;

			// Must run after both toolbars are filled, since Connect2ToolBar copies only the links
			// present at this moment. COMM_GRIDTOOLBAR has no holder yet at this point, so the
			// merged bar inherits none and gets m_Holder further down.
			COMM_GRIDTREETOOLBAR =Connect2ToolBar(COMM_GRIDTOOLBAR, COMM_TREETOOLBAR);
			#endregion

			// Sizes and Movable here apply to the three fixed toolbars; the merged bar, if
			// created, is sized 400 by 20 further down.
			COMM_GRIDTOOLBAR.Size                   = new System.Drawing.Size(200,20);
			COMM_TREETOOLBAR.Size                   = new System.Drawing.Size(200,20);
			COMM_REPORTTOOLBAR.Size					= new System.Drawing.Size(200,20);


			COMM_GRIDTOOLBAR.Movable				= true;
			COMM_TREETOOLBAR.Movable				= true;
			COMM_REPORTTOOLBAR.Movable				= true;
			// Null only if Connect2ToolBar caught an exception.
			if(COMM_GRIDTREETOOLBAR != null)
			{
				COMM_GRIDTREETOOLBAR.Size			= new System.Drawing.Size(400,20);
				COMM_GRIDTREETOOLBAR.Dock			= DockStyle.Top;
				COMM_GRIDTREETOOLBAR.CommandHolder	= m_Holder;
			}
		}


		/// <summary>
		/// When one argument is null, returns the other bar itself, not a copy. Otherwise it
		/// returns a new toolbar with fresh image-only links to bar1's commands, then bar2's. Only
		/// the first bar2 link gets a separator, and neither bar's own delimiters are copied.
		/// Merging the 6 grid links with the 8 tree links gives 14 buttons with one separator,
		/// before the second 添加. Any exception yields null, and two null arguments also give null.
		/// </summary>
		public C1ToolBar Connect2ToolBar(C1ToolBar bar1, C1ToolBar bar2)
		{
			try
			{
				if(bar1	== null)	return bar2;
				if(bar2 == null)	return bar1;

				C1ToolBar rtnToolBar =new C1ToolBar();
				rtnToolBar.CommandHolder = bar1.CommandHolder;
				
				foreach(C1CommandLink link in bar1.CommandLinks)
				{
					C1CommandLink rtnLink = new C1CommandLink(link.Command);
					rtnLink.ButtonLook				= ButtonLookFlags.Image;
					rtnToolBar.CommandLinks.Add(rtnLink);
				}
				bool flag =true;
				foreach(C1CommandLink link in bar2.CommandLinks)
				{
					C1CommandLink rtnLink		= new C1CommandLink(link.Command);
					if(flag)
						rtnLink.Delimiter		= true;
					rtnLink.ButtonLook			= ButtonLookFlags.Image;
					rtnToolBar.CommandLinks.Add(rtnLink);
					flag = false;
				}
				return rtnToolBar;
			}
			catch(Exception)
			{
				return null;
			}
			finally
			{}
		}
		/// <summary>
		/// links is a '|'-separated list of LinksTable keys, each optionally followed by ':' and a
		/// button text. For "添加|单价分析:分析|xyz" the toolbar gets 添加 and a 单价分析 button labelled 分析,
		/// while the unknown key xyz is skipped. In "a:b:c" only b is used as the text. An empty
		/// string yields an empty toolbar; null yields null.
		/// </summary>
		public C1ToolBar CustmerToolBar(string links)
		{
			if(links == null)	return null;
			
			C1ToolBar rtnToolBar			= new C1ToolBar();
			Size size						= new Size(200,20);
			rtnToolBar.Dock					= DockStyle.Top;
			rtnToolBar.Size					= size;

			foreach(string link in links.Split('|'))
			{
				string[]		param		= link.Split(':');
				C1CommandLink	sourceLink	= this.LinksTable[param[0]] as C1CommandLink;
				if(sourceLink	== null)	continue;
				// Only the command and the optional text come from the stored link; its Delimiter
				// and other settings are not copied.
				C1CommandLink	addLink		= new C1CommandLink(sourceLink.Command);
				addLink.ButtonLook			= ButtonLookFlags.Image;
				if(param.Length	> 1)	addLink.Text	= param[1];
				if(addLink	!= null)
					rtnToolBar.CommandLinks.Add(addLink);
			}
			return rtnToolBar;
		}

		/// <summary>
		/// Does nothing when either argument is null. Any exception from the holder is swallowed,
		/// so a failure leaves the control without a menu and reports no error.
		/// </summary>
		public virtual void SetContextMenu(Control ctrl, C1ContextMenu menu)
		{
			try
			{
				if(ctrl			== null)	return;
				if(menu			== null)	return;
				m_Holder.SetC1ContextMenu(ctrl, menu);
			}
			catch(Exception)
			{}
			finally
			{}
		}
		/// <summary>
		/// Copies each toolbar link's command and Delimiter into a new context menu, but not custom
		/// link text set by CustmerToolBar. A null toolBar throws inside the loop and the exception
		/// is swallowed, so nothing is attached. The result goes through the virtual overload
		/// above, so an override of that overload applies here too.
		/// </summary>
		public virtual void SetContextMenu(Control ctrl , C1ToolBar toolBar)
		{
			try
			{
				C1ContextMenu menu			= new C1ContextMenu();
				
				foreach(C1CommandLink link in toolBar.CommandLinks)
				{
					C1CommandLink addLink				= new C1CommandLink(link.Command);
					addLink.ButtonLook					= ButtonLookFlags.Image;
					addLink.Delimiter					= link.Delimiter;
					((C1CommandMenu)menu).CommandLinks.Add(addLink);
				}
				SetContextMenu(ctrl, menu);
			}
			catch(Exception)
			{}
			finally
			{}
		}
	}
}
