' Stands in for the licence and sign-in library AppRole, with only the members the plug-in calls.
' It holds no licence and no account: the licence is always refused and no trial time is reported.
Imports System.Security.Cryptography
Imports System.Text

''' <summary>The product's licence: the shared values name the product, the instance checks it.</summary>
Public Class RoleConfig
    Public Shared Pid, Version, AppName, ImgPath, Pname As String

    ''' <summary>Whether a paid licence is in force: never here.</summary>
    Public Function CheckRole() As Boolean
        Return False
    End Function

    ''' <summary>Starts the free use; "1" would allow it, this stand-in refuses with "0".</summary>
    Public Function Start() As String
        Return "0"
    End Function

    Public Function GetLogName() As String
        Return Login.lname
    End Function

    Public Function GetPassWord() As String
        Return Login.lpwd
    End Function

    ''' <summary>Trial days left for the user; negative: no trial time.</summary>
    Public Shared Function GetFreeTime(ByVal username As String) As Integer
        Return -1
    End Function

    ''' <summary>MD5 of the file, as lower-case hex.</summary>
    Public Shared Function GetMd5Hash(ByVal path As String) As String
        Using md As MD5 = MD5.Create(), fs As IO.FileStream = IO.File.OpenRead(path)
            Return BitConverter.ToString(md.ComputeHash(fs)).Replace("-", "").ToLower()
        End Using
    End Function
End Class

''' <summary>The signed-in account: nobody is signed in.</summary>
Public Class Login
    Public Shared lname As String = ""
    Public Shared lpwd As String = ""
End Class

Public Class Jiami
    ''' <summary>AES encryption of the text under a key made from the key string (its MD5), as Base64.</summary>
    Public Function Encrypt(ByVal text As String, ByVal key As String) As String
        Using aes As Aes = Aes.Create(), md As MD5 = MD5.Create()
            aes.Key = md.ComputeHash(Encoding.UTF8.GetBytes(key))
            aes.IV = New Byte(15) {}
            Dim data As Byte() = Encoding.UTF8.GetBytes(text)
            Return Convert.ToBase64String(aes.CreateEncryptor().TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function
End Class

''' <summary>The settings button of the dialogs; a click asks for the update check.</summary>
Public Class UC_Set
    Inherits UserControl
    Public Shared Pid, Logname, Password, Pname, Version, ImgPath As String
    Public Shared IsSale As Boolean
    Public Shared Event UpdateEvent()

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        RaiseEvent UpdateEvent()
    End Sub
End Class

''' <summary>The trial reminder: how many days of trial are left.</summary>
Public Class frmFreeTime
    Inherits Form
    Public time As Integer
    Public frmMain As Form

    Public Sub New()
        Text = "试用提醒"
        ClientSize = New Size(240, 60)
        FormBorderStyle = FormBorderStyle.FixedToolWindow
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .Text = "试用期还剩 " & time & " 天"})
        MyBase.OnLoad(e)
    End Sub
End Class
