' Gives access to the localized VbLibrary.strings resources and to message boxes built from them.
' One Shared instance owns the ResourceManager. Items exposes that instance, so
' Resource.Items("KEY") goes through the default Item property. The Show methods look up message
' text by key and take their caption from a KEY_CAPTION_ entry, and the question variants return
' True only for Yes or OK.
Imports System
Imports System.Reflection
Imports System.Globalization
Imports System.Windows.Forms

Public Class Resource
    ''' <summary>
    ''' Created once by the Shared initializer; the private constructor keeps it the only instance.
    ''' </summary>
    Private Shared m_resource As New Resource()

    Private m_resourcemanger As System.Resources.ResourceManager = Nothing


    Private Sub New()
        ' The base name must match the embedded VbLibrary.strings resource in this assembly,
        ' otherwise lookups throw MissingManifestResourceException.
        m_resourcemanger = New System.Resources.ResourceManager("VbLibrary.strings", Me.GetType().Assembly)
    End Sub


    Public Shared ReadOnly Property Items() As Resource
        Get
            Return m_resource
        End Get
    End Property


    ''' <summary>
    ''' Looks up the key for the current culture with the usual ResourceManager fallback to parent
    ''' cultures. A missing key gives an empty string rather than Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String) As String
        Get
            Dim str As String

            str = Me.m_resourcemanger.GetString(key, CultureInfo.CurrentCulture)

            If (str Is Nothing) Then
                Return ""
            Else
                Return str
            End If
        End Get
    End Property

    ''' <summary>
    ''' Formats the text with par in the current culture, so "Row {0}" with par 5 gives "Row 5". A
    ''' missing key returns empty without formatting.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String, ByVal ParamArray par() As Object) As String
        Get
            Dim str As String

            str = Me.m_resourcemanger.GetString(key, CultureInfo.CurrentCulture)

            If (str Is Nothing) Then
                Return ""
            Else
                Return String.Format(CultureInfo.CurrentCulture, str, par)
            End If
        End Get
    End Property

    ''' <summary>
    ''' A missing key yields a one-element array holding an empty string, because splitting ""
    ''' returns one empty element.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String, ByVal separator As Char) As String()
        Get
            Dim str, retStr() As String

            str = Me.m_resourcemanger.GetString(key, CultureInfo.CurrentCulture)
            If str Is Nothing Then str = ""
            retStr = str.Split(separator)
            If (retStr Is Nothing) Then
                Dim defstr(0) As String
                defstr(0) = ""
                Return defstr
            Else
                Return retStr
            End If
        End Get
    End Property


    ''' <summary>
    ''' name is the full manifest resource name, including the default namespace. Nothing comes back
    ''' when no such resource is embedded.
    ''' </summary>
    Public Shared Function GetStream(ByVal name As String) As System.IO.Stream
        Return System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(name)
    End Function


    Public Shared Sub ShowMessage(ByVal messageKey As String)
        ' Unlike Item, this passes GetString's result straight to MessageBox, so a missing key
        ' shows an empty message. The caption goes through Items' default property.
        System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_MESSAGE"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
    End Sub

    Public Shared Sub ShowMessage(ByVal messageKey As String, ByVal ParamArray par() As Object)
        ' A missing key makes the format string Nothing, which makes String.Format throw
        ' ArgumentNullException.
        System.Windows.Forms.MessageBox.Show(String.Format(m_resource.m_resourcemanger.GetString(messageKey), par), Items("KEY_CAPTION_MESSAGE"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
    End Sub

    Public Shared Sub ShowWarning(ByVal messageKey As String)
        System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_WARNING"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
    End Sub

    Public Shared Sub ShowError(ByVal messageKey As String)
        System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_ERROR"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' With dFirstButton False, No is the default button, so pressing Enter answers No.
    ''' </summary>
    Public Shared Function ShowYesNo(ByVal messageKey As String, Optional ByVal dFirstButton As Boolean = True) As Boolean
        If dFirstButton Then
            Return System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_YESNO"), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes
        Else
            '默认显示NO
            Return System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_YESNO"), _
                                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                                                   MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes
        End If

    End Function
    Public Shared Function ShowYesNo(ByVal key As String, ByVal ParamArray par() As Object) As Boolean
        ' Always defaults to No, and builds its text through Item(key, par) in the current
        ' culture.
        Return (System.Windows.Forms.MessageBox.Show(m_resource(key, par), Items("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes)

    End Function

    Public Shared Function ShowOkCancel(ByVal messageKey As String) As Boolean
        ' Returns True only for OK. Cancel or closing the box returns False, which ends
        ' ParseDllError's retry loop.
        Return System.Windows.Forms.MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_OKCANCLE"), System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.OK
    End Function
End Class
