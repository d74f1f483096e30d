/*
 * A base form that opens centered and keeps a static list of the FormAndSetting objects of loaded
 * forms. It adds the form's entry on Load unless the list already contains it, and removes it on
 * Closed. ShowGridTip moves a shared status bar control to the current grid cell on the calling
 * thread. A background thread then shows the message, flashes the text colour, and hides the bar.
 * Load also clears LineLimit on every nested label.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using System.Threading;
using System.Diagnostics;
using System.Drawing;

using C1.Win.C1FlexGrid;


namespace WaterCost.Ixtator
{
	public class BaseForm : System.Windows.Forms.Form
	{
		private static Control _TheMainStatusBar = null;
		public static Control TheMainStatusBar
		{
			get
			{
				return _TheMainStatusBar;
			}
			set
			{
				// The setter assigns only once; later assignments are ignored while a control is
				// set.
				if (_TheMainStatusBar == null)
					_TheMainStatusBar = value;
			}
		}

		/// <summary>
		/// One mutex shared by all StatusThread instances, so flashes run one after another instead
		/// of interleaving.
		/// </summary>
		private static Mutex mutex = new Mutex(false);



		public static void ShowGridTip(BaseGrid grid, string message, EnumStatusMode mode)
		{
			if (mode == EnumStatusMode.Normal)
				ShowNormalStatusBarText(grid, message);
			if (EnumStatusMode.Warring == mode)
				ShowWarringStatusBarText(grid, message);
		}

		private static void ShowNormalStatusBarText(BaseGrid grid, string message)
		{
			StatusThread mythread = new StatusThread(grid, mutex, TheMainStatusBar, EnumStatusMode.Warring, message);
			Thread t = new Thread(new ThreadStart(mythread.ThreadProc));

			t.Start();
		}

		class StatusThread
		{
			Mutex mtx;
			Control pnl;
			EnumStatusMode mode;
			string message;
			Point location;

			public StatusThread(BaseGrid grid, Mutex _mtx, Control _pnl, EnumStatusMode _mode, string _msg)
			{
				mtx = _mtx;
				pnl = _pnl;
				mode = _mode;
				message = _msg;

				// This runs on the caller's thread and clamps the bar to the primary screen. For
				// example, with screen width 1920, bar width 300 and cell right edge 1800, left
				// becomes 1620.
				Rectangle rect = grid.GetCellRect(grid.Row, grid.Col);

				rect = grid.RectangleToScreen(rect);

				int left = rect.Right;
				int top = rect.Bottom;

				if (left + pnl.Width > Screen.PrimaryScreen.Bounds.Width)
				{
					left = Screen.PrimaryScreen.Bounds.Width - pnl.Width;
				}

				if (top + pnl.Height > Screen.PrimaryScreen.Bounds.Height)
				{
					top = Screen.PrimaryScreen.Bounds.Height - pnl.Height;
				}

				location = new Point(left, top);

				pnl.Location = location;
				pnl.Visible = true;
			}

			public void ThreadProc()
			{
				bool owned = false;
				try
				{
					System.Diagnostics.Debug.WriteLine("Thread from StatusThread of BaseForm");
					// Blocks until any earlier flash releases the mutex. The owned flag makes the
					// finally block release it only when this thread holds it.
					mtx.WaitOne();
					owned = true;
					System.Drawing.Color orginalColor = System.Drawing.Color.Empty;
					// BeginInvoke queues the UI changes on the control's thread and does not wait,
					// so the loop below is driven by its own sleeps.
					pnl.BeginInvoke((MethodInvoker)delegate
					{
						pnl.Location = location;
						pnl.Visible = true;
						pnl.Text = message;
						// The captured variable is filled on the UI thread. The queued delegates
						// run in order, so it is set before the restoring delegate reads it.
						orginalColor = pnl.BackColor;
					});
					bool b = true;
					// 24 steps of 100 ms give about 2.4 seconds of flashing, starting with red.
					for (int i = 0; i < 24; i++)
					{
						// color is a new local each iteration, so each queued delegate keeps its
						// own value.
						System.Drawing.Color color = (b) ? System.Drawing.Color.Red : System.Drawing.Color.Green;
						pnl.BeginInvoke((MethodInvoker)delegate { pnl.ForeColor = color; });
						b = !b;
						System.Threading.Thread.Sleep(100);
					}

					pnl.BeginInvoke((MethodInvoker)delegate { pnl.BackColor = orginalColor; });
				}
				catch (Exception)
				{ }
				finally
				{
					// Runs even after an exception, so the bar is always hidden and the mutex
					// released if it was acquired.
					try
					{
						// Wrapped separately so that a failing BeginInvoke still lets the mutex be
						// released.
						pnl.BeginInvoke((MethodInvoker)delegate { pnl.Visible = false; });
					}
					catch (Exception)
					{ }
					if (owned)
						mtx.ReleaseMutex();
				}
			}
		}

		private static void ShowWarringStatusBarText(BaseGrid grid, string message)
		{
			ShowNormalStatusBarText(grid, message);
		}

		public BaseForm()
		{
			this.StartPosition = FormStartPosition.CenterScreen;
			this.Load += new EventHandler(BaseForm_Load);
			this.Closed += new EventHandler(BaseForm_Closed);
		}

		/// <summary>
		/// A static list shared by every BaseForm. Contains and Remove match entries by their
		/// Equals.
		/// </summary>
		public static System.Collections.ArrayList AllForms = new ArrayList();

		void BaseForm_Closed(object sender, EventArgs e)
		{
			// Removal uses a newly built FormAndSetting, so it finds the loaded entry only if the
			// two compare equal.
			FormAndSetting setting = getFormAndSetting();

			AllForms.Remove(setting);
		}

		void BaseForm_Load(object sender, EventArgs e)
		{
			DrawCutLabels(this);

			FormAndSetting setting = getFormAndSetting();

			if (AllForms.Contains(setting))
				return;

			AllForms.Add(setting);
		}

		/// <summary>
		/// Mono's Label leaves out a line of text taller than the label (its StringFormat has LineLimit)
		/// where Windows draws it cut; the labels are sized for Windows' fonts, so the flag is cleared.
		/// </summary>
		static void DrawCutLabels(Control parent)
		{
			// If the private field is absent, format is null and labels are left unchanged, but
			// the recursion still visits every child.
			System.Reflection.FieldInfo format = typeof(Label).GetField("string_format", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
			foreach (Control c in parent.Controls)
			{
				if (c is Label && format != null)
					((StringFormat)format.GetValue(c)).FormatFlags &= ~StringFormatFlags.LineLimit;
				DrawCutLabels(c);
			}
		}

		/// <summary>
		/// Virtual, so subclasses can supply the object used in the AllForms list.
		/// </summary>
		protected virtual FormAndSetting getFormAndSetting()
		{
			return new FormAndSetting(this);
		}


	}
}
