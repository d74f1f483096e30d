/*
 * Implements a formula-editor dialog with two text boxes: a main formula box and a box of related
 * formulas separated by commas. Formulas are built by double-clicking names from a list or
 * pressing operator buttons. The caller sets ItemNames, and optionally Formula, before showing the
 * dialog. On load, the names fill the list and the click handlers are attached. Whichever text box
 * last had focus sets IsMainFormula, which picks the box that receives new text. OK closes with
 * DialogResult.OK only when both boxes pass their checks against ItemNames.
 */
using System;
using System.Collections.Specialized;
using System.Drawing;
using System.Windows.Forms;
using Business.Function;
using CustomFormula;

namespace Business.Dialog;

public class CombindFormula : Form
{
    internal Button ButtonRk;

    internal Button ButtonLk;

    internal Button ButtonDiv;

    internal Button ButtonPower;

    internal Button ButtonSub;

    internal Button ButtonAdd;

    internal ListBox m_List;

    internal Button ButtonCancel;

    internal Button ButtonOk;

    private RichTextBox m_TextBoxFormula;

    private RichTextBox m_TxtFormula_other;

    private Label label1;

    private Label label2;

    internal System.Windows.Forms.Button btnSepartor;

    internal System.Windows.Forms.Button btnEqual;

    /// <summary>
    /// The getter joins the two boxes with a comma only when the related box is not blank. The
    /// setter splits the trimmed value at its first comma, so "A+B,X=A,Y=B" puts "A+B" in the main
    /// box and "X=A,Y=B" in the related box. With no comma, or a comma at index 0, the whole text
    /// goes to the main box and the related box is left unchanged.
    /// </summary>
    public string Formula
    {
        get
        {
            var text = m_TextBoxFormula.Text;
            var text2 = m_TxtFormula_other.Text;
            if (text2.Trim().Equals(""))
            {
                return text;
            }
            return text + "," + text2;
        }
        set
        {
            var text = value.Trim();
            var num = text.IndexOf(",", 0);
            if (num > 0)
            {
                var text2 = text.Substring(0, num);
                var text3 = text.Substring(num + 1, text.Length - num - 1);
                this.m_TextBoxFormula.Text = text2;
                this.m_TxtFormula_other.Text = text3;
            }
            else
            {
                this.m_TextBoxFormula.Text = text;
            }
        }
    }

    private System.ComponentModel.Container components;

    /// <summary>
    /// Operand names allowed in formulas. They are shown in the list on load and checked by both
    /// validators, so they must be set before the form loads.
    /// </summary>
    public StringCollection ItemNames;

    /// <summary>
    /// Stays at the value set by the last focused text box, because clicking the list or a button
    /// does not change it.
    /// </summary>
    public bool IsMainFormula = true;

    public CombindFormula()
    {
        InitializeComponent();
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing && (components != null))
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
        this.ButtonRk = new System.Windows.Forms.Button();
        this.ButtonLk = new System.Windows.Forms.Button();
        this.ButtonDiv = new System.Windows.Forms.Button();
        this.ButtonPower = new System.Windows.Forms.Button();
        this.ButtonSub = new System.Windows.Forms.Button();
        this.ButtonAdd = new System.Windows.Forms.Button();
        this.m_List = new System.Windows.Forms.ListBox();
        this.ButtonCancel = new System.Windows.Forms.Button();
        this.ButtonOk = new System.Windows.Forms.Button();
        this.m_TextBoxFormula = new System.Windows.Forms.RichTextBox();
        this.m_TxtFormula_other = new System.Windows.Forms.RichTextBox();
        this.label1 = new System.Windows.Forms.Label();
        this.label2 = new System.Windows.Forms.Label();
        this.btnSepartor = new System.Windows.Forms.Button();
        this.btnEqual = new System.Windows.Forms.Button();
        base.SuspendLayout();
        this.ButtonRk.BackColor = System.Drawing.Color.FromArgb(0, 236, 233, 216);
        this.ButtonRk.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
        this.ButtonRk.Location = new System.Drawing.Point(170, 112);
        this.ButtonRk.Name = "ButtonRk";
        this.ButtonRk.Size = new System.Drawing.Size(29, 22);
        this.ButtonRk.TabIndex = 21;
        this.ButtonRk.Text = ")";
        this.ButtonLk.BackColor = System.Drawing.Color.FromArgb(0, 236, 233, 216);
        this.ButtonLk.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
        this.ButtonLk.Location = new System.Drawing.Point(138, 112);
        this.ButtonLk.Name = "ButtonLk";
        this.ButtonLk.Size = new System.Drawing.Size(29, 22);
        this.ButtonLk.TabIndex = 20;
        this.ButtonLk.Text = "(";
        this.ButtonDiv.BackColor = System.Drawing.Color.FromArgb(0, 236, 233, 216);
        this.ButtonDiv.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
        this.ButtonDiv.Location = new System.Drawing.Point(106, 112);
        this.ButtonDiv.Name = "ButtonDiv";
        this.ButtonDiv.Size = new System.Drawing.Size(29, 22);
        this.ButtonDiv.TabIndex = 19;
        this.ButtonDiv.Text = "/";
        this.ButtonPower.BackColor = System.Drawing.Color.FromArgb(0, 236, 233, 216);
        this.ButtonPower.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
        this.ButtonPower.Location = new System.Drawing.Point(74, 112);
        this.ButtonPower.Name = "ButtonPower";
        this.ButtonPower.Size = new System.Drawing.Size(29, 22);
        this.ButtonPower.TabIndex = 18;
        this.ButtonPower.Text = "*";
        this.ButtonSub.BackColor = System.Drawing.Color.FromArgb(0, 236, 233, 216);
        this.ButtonSub.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
        this.ButtonSub.Location = new System.Drawing.Point(42, 112);
        this.ButtonSub.Name = "ButtonSub";
        this.ButtonSub.Size = new System.Drawing.Size(29, 22);
        this.ButtonSub.TabIndex = 17;
        this.ButtonSub.Text = "-";
        this.ButtonAdd.BackColor = System.Drawing.Color.FromArgb(0, 236, 233, 216);
        this.ButtonAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
        this.ButtonAdd.Location = new System.Drawing.Point(8, 112);
        this.ButtonAdd.Name = "ButtonAdd";
        this.ButtonAdd.Size = new System.Drawing.Size(29, 22);
        this.ButtonAdd.TabIndex = 16;
        this.ButtonAdd.Text = "+";
        this.m_List.ItemHeight = 12;
        this.m_List.Location = new System.Drawing.Point(8, 144);
        this.m_List.Name = "m_List";
        this.m_List.Size = new System.Drawing.Size(304, 148);
        this.m_List.TabIndex = 3;
        this.ButtonCancel.BackColor = System.Drawing.Color.FromArgb(0, 236, 233, 216);
        this.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        this.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
        this.ButtonCancel.Location = new System.Drawing.Point(416, 264);
        this.ButtonCancel.Name = "ButtonCancel";
        this.ButtonCancel.Size = new System.Drawing.Size(72, 26);
        this.ButtonCancel.TabIndex = 15;
        this.ButtonCancel.Text = "取消(&C)";
        this.ButtonOk.BackColor = System.Drawing.Color.FromArgb(0, 236, 233, 216);
        this.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
        this.ButtonOk.Location = new System.Drawing.Point(328, 264);
        this.ButtonOk.Name = "ButtonOk";
        this.ButtonOk.Size = new System.Drawing.Size(72, 26);
        this.ButtonOk.TabIndex = 14;
        this.ButtonOk.Text = "确定(&O)";
        this.ButtonOk.Click += new System.EventHandler(ButtonOk_Click);
        this.m_TextBoxFormula.Location = new System.Drawing.Point(8, 40);
        this.m_TextBoxFormula.Name = "m_TextBoxFormula";
        this.m_TextBoxFormula.Size = new System.Drawing.Size(304, 64);
        this.m_TextBoxFormula.TabIndex = 23;
        this.m_TextBoxFormula.Text = "";
        this.m_TxtFormula_other.Location = new System.Drawing.Point(328, 40);
        this.m_TxtFormula_other.Name = "m_TxtFormula_other";
        this.m_TxtFormula_other.Size = new System.Drawing.Size(160, 200);
        this.m_TxtFormula_other.TabIndex = 24;
        this.m_TxtFormula_other.Text = "";
        this.label1.Location = new System.Drawing.Point(16, 8);
        this.label1.Name = "label1";
        this.label1.Size = new System.Drawing.Size(184, 23);
        this.label1.TabIndex = 25;
        this.label1.Text = "编辑材料单价计算公式";
        this.label2.Location = new System.Drawing.Point(328, 8);
        this.label2.Name = "label2";
        this.label2.Size = new System.Drawing.Size(160, 32);
        this.label2.TabIndex = 26;
        this.label2.Text = "编辑计算相关公式，各公式之间用“,”隔开";
        this.btnSepartor.BackColor = System.Drawing.Color.FromArgb(0, 236, 233, 216);
        this.btnSepartor.Enabled = false;
        this.btnSepartor.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
        this.btnSepartor.Location = new System.Drawing.Point(248, 112);
        this.btnSepartor.Name = "btnSepartor";
        this.btnSepartor.Size = new System.Drawing.Size(29, 22);
        this.btnSepartor.TabIndex = 27;
        this.btnSepartor.Text = ",";
        this.btnEqual.BackColor = System.Drawing.Color.FromArgb(0, 236, 233, 216);
        this.btnEqual.Enabled = false;
        this.btnEqual.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
        this.btnEqual.Location = new System.Drawing.Point(288, 112);
        this.btnEqual.Name = "btnEqual";
        this.btnEqual.Size = new System.Drawing.Size(29, 22);
        this.btnEqual.TabIndex = 28;
        this.btnEqual.Text = "=";
        base.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
        base.ClientSize = new System.Drawing.Size(504, 310);
        base.Controls.Add(this.btnEqual);
        base.Controls.Add(this.btnSepartor);
        base.Controls.Add(this.label2);
        base.Controls.Add(this.label1);
        base.Controls.Add(this.m_TxtFormula_other);
        base.Controls.Add(this.m_TextBoxFormula);
        base.Controls.Add(this.ButtonRk);
        base.Controls.Add(this.ButtonLk);
        base.Controls.Add(this.ButtonDiv);
        base.Controls.Add(this.ButtonPower);
        base.Controls.Add(this.ButtonSub);
        base.Controls.Add(this.ButtonAdd);
        base.Controls.Add(this.ButtonCancel);
        base.Controls.Add(this.ButtonOk);
        base.Controls.Add(this.m_List);
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        base.Name = "CombindFormula";
        base.ShowInTaskbar = false;
        base.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
        this.Text = "公式编辑器";
        base.Load += new System.EventHandler(CombindFormula_Load);
        base.ResumeLayout(false);
    }

    /// <summary>
    /// Handlers are attached here rather than in InitializeComponent, so they are only active once
    /// the form has loaded.
    /// </summary>
    private void CombindFormula_Load(object sender, EventArgs e)
    {
        if (ItemNames != null)
        {
            foreach (string itemName in ItemNames)
            {
                m_List.Items.Add(itemName);
            }
        }
        m_List.DoubleClick += new System.EventHandler(m_List_DoubleClick);
        ButtonAdd.Click += new System.EventHandler(ButtonSign_Click);
        ButtonSub.Click += new System.EventHandler(ButtonSign_Click);
        ButtonPower.Click += new System.EventHandler(ButtonSign_Click);
        ButtonDiv.Click += new System.EventHandler(ButtonSign_Click);
        ButtonLk.Click += new System.EventHandler(ButtonSign_Click);
        ButtonRk.Click += new System.EventHandler(ButtonSign_Click);
        btnSepartor.Click += new System.EventHandler(ButtonSign_Click);
        btnEqual.Click += new System.EventHandler(ButtonSign_Click);
        m_TxtFormula_other.GotFocus += new System.EventHandler(m_TxtFormula_other_GotFocus);
        m_TextBoxFormula.GotFocus += new System.EventHandler(m_TextBoxFormula_GotFocus);
    }

    /// <summary>
    /// Appends at the end of the text, not at the caret.
    /// </summary>
    private void m_List_DoubleClick(object sender, EventArgs e)
    {
        var selectedItem = this.m_List.SelectedItem;
        if (selectedItem != null)
        {
            if (IsMainFormula)
            {
                this.m_TextBoxFormula.Text = this.m_TextBoxFormula.Text + selectedItem.ToString().Trim();
            }
            else
            {
                this.m_TxtFormula_other.Text = this.m_TxtFormula_other.Text + selectedItem.ToString().Trim();
            }
        }
    }

    /// <summary>
    /// The button caption is the token that gets appended, so changing a button's Text changes what
    /// it inserts.
    /// </summary>
    private void ButtonSign_Click(object sender, EventArgs e)
    {
        var button = (Button)sender;
        if (IsMainFormula)
        {
            this.m_TextBoxFormula.Text = this.m_TextBoxFormula.Text + button.Text;
        }
        else
        {
            this.m_TxtFormula_other.Text = this.m_TxtFormula_other.Text + button.Text;
        }
    }

    /// <summary>
    /// Because of the &amp;&amp;, the related formulas are only checked once the main formula
    /// passes. On failure the dialog stays open.
    /// </summary>
    private void ButtonOk_Click(object sender, EventArgs e)
    {
        try
        {
            Cursor.Current = Cursors.WaitCursor;
            if (ValidateFormula(this.m_TextBoxFormula) && isOtherFormulaOk())
            {
                base.DialogResult = System.Windows.Forms.DialogResult.OK;
                base.Close();
            }
        }
        catch (Exception ex)
        {
            ExceptionFinction.HandleOtherExption(ex, this);
        }
        finally
        {
            Cursor.Current = Cursors.Default;
        }
    }

    /// <summary>
    /// SetFormula yields the operand names, and the first name not found in ItemNames is selected
    /// and coloured red. A null array counts as valid.
    /// </summary>
    private bool ValidateFormula(RichTextBox RtxBox)
    {
        try
        {
            FormulaParser formulaParser = new FormulaParser();
            var array = formulaParser.SetFormula(RtxBox.Text);
            if (array != null)
            {
                for (var i = 0; i < array.Length; i++)
                {
                    if (!ItemNames.Contains(array[i]))
                    {
                        var start = this.m_TextBoxFormula.Text.IndexOf(array[i]);
                        var length = array[i].Length;
                        RtxBox.Select(start, length);
                        RtxBox.SelectionColor = Color.Red;
                        return false;
                    }
                }
            }
            return true;
        }
        catch (Exception ex)
        {
            ExceptionFinction.HandleOtherExption(ex, this);
            return false;
        }
    }

    /// <summary>
    /// Unlike ValidateFormula, failures here give no highlight, and exceptions simply return false.
    /// </summary>
    private bool isOtherFormulaOk()
    {
        try
        {
            var array = this.m_TxtFormula_other.Text.Trim();
            string[] array2;
            if (array.Equals(""))
            {
                return true;
            }
            array2 = array.Split(',');
            var formulaParser = new FormulaParser();
            var num = 0;
            while (true)
            {
                if (num >= array2.Length)
                {
                    return true;
                }
                // Rejects a piece with no "=" (-1) as well as one that starts with "=" (0).
                if (array2[num].IndexOf("=") <= 0)
                {
                    break;
                }
                // The "=" is turned into "+" so that both sides parse as one expression. For
                // example, "X=A*B" parses as "X+A*B", so X, A and B must all be in ItemNames.
                var array3 = formulaParser.SetFormula(array2[num].Replace("=", "+"));
                if (array3 != null)
                {
                    var i = 0;
                    while (i < array3.Length)
                    {
                        if (ItemNames.Contains(array3[i]))
                        {
                            i++;
                            continue;
                        }
                        return false;
                    }
                }
                num++;
            }
            return false;
        }
        catch (Exception)
        {
            return false;
        }
    }

    /// <summary>
    /// Focusing the related box enables "=" and ",", which only make sense in the comma-separated
    /// related formulas.
    /// </summary>
    private void m_TxtFormula_other_GotFocus(object sender, EventArgs e)
    {
        IsMainFormula = false;
        this.btnEqual.Enabled = true;
        this.btnSepartor.Enabled = true;
    }

    /// <summary>
    /// Focusing the main box disables those buttons again.
    /// </summary>
    private void m_TextBoxFormula_GotFocus(object sender, EventArgs e)
    {
        IsMainFormula = true;
        this.btnEqual.Enabled = false;
        this.btnSepartor.Enabled = false;
    }
}
