' Wraps a single ResourceManager over the "VersionControl.strings" table so that the rest of the
' program can fetch localized text by key and show standard message boxes. The private constructor
' and the shared instance mean every lookup goes through one manager. The indexers turn missing
' keys into empty results. The shared dialog helpers read their message text and the caption keys
' from that same instance.
Imports System.Resources
Imports System.Reflection
Imports System.Globalization
Imports System.Windows.Forms
Imports System.IO

Public Class Resource
    ''' <summary>
    ''' Created once when the class is first used, and the private constructor prevents any other
    ''' instance.
    ''' </summary>
    Private Shared m_resource As Resource = New Resource()
    Private m_resourcemanger As ResourceManager = Nothing
    Private Sub New()
        m_resourcemanger = New ResourceManager("VersionControl.strings", Me.GetType().Assembly)
    End Sub
    Public Shared ReadOnly Property Items() As Resource
        Get
            Items = m_resource
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal key As String) As String
        Get
            Dim str As String = m_resourcemanger.GetString(key, CultureInfo.CurrentCulture)
            ' A missing key yields "" rather than Nothing, so callers can concatenate the result
            ' without checking it.
            If str Is Nothing Then Return "" Else Return str
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal key As String, ByVal ParamArray par As Object()) As String
        Get
            Dim str As String = m_resourcemanger.GetString(key, CultureInfo.CurrentCulture)
            ' When the key is missing, the empty string is returned unformatted, so the arguments
            ' are ignored.
            If str Is Nothing Then Return "" Else Return String.Format(CultureInfo.CurrentCulture, str, par)
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal key As String, ByVal separator As Char) As String()
        Get
            Dim str() As String
            Dim s As String
            s = m_resourcemanger.GetString(key, CultureInfo.CurrentCulture)
            ' str stays Nothing when the key is missing, which the next branch relies on. For
            ' example, "a;b" split on ";" gives {"a", "b"}.
            If s IsNot Nothing Then str = s.Split(separator)

            If str Is Nothing Then
                ' A missing key produces a one-element array holding "", never an empty array.
                Dim str1(0) As String
                str1(0) = ""
                Return str1
            Else
                Return str
            End If
        End Get
    End Property

    Public Shared Function GetStream(ByVal name As String) As Stream
        ' The name must be the full manifest resource name in the executing assembly.
        Return [System].Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(name)
    End Function
    Public Shared Sub ShowMessage(ByVal messageKey As String)
        ' GetString without a culture argument resolves the text using the current UI culture,
        ' while the indexers pass CurrentCulture.
        MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_MESSAGE"), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    Public Shared Sub ShowMessage(ByVal messageKey As String, ByVal ParamArray par As Object())
        MessageBox.Show(String.Format(m_resource.m_resourcemanger.GetString(messageKey), par), Items("KEY_CAPTION_MESSAGE"), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    Public Shared Sub ShowWarning(ByVal messageKey As String)
        MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_WARNING"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub
    Public Shared Sub ShowError(ByVal messageKey As String)
        MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    ''' <summary>
    ''' Passing False makes No the default button; the result is True only when Yes is clicked.
    ''' </summary>
    Public Shared Function ShowYesNo(ByVal messageKey As String, Optional ByVal dFirstButton As Boolean = True) As Boolean
        If dFirstButton Then
            Return MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = MsgBoxResult.Yes
        Else
            Return MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = MsgBoxResult.Yes
        End If
    End Function
    Public Shared Function ShowYesNo(ByVal key As String, ByVal ParamArray par As Object()) As Boolean
        ' This overload formats through the indexer and always defaults to No.
        Return MessageBox.Show(m_resource.Item(key, par), Items("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = MsgBoxResult.Yes
    End Function
    Public Shared Function ShowOkCancel(ByVal messageKey As String) As Boolean
        Return MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_OKCANCLE"), MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = MsgBoxResult.Ok
    End Function
End Class
