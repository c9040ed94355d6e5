' Serializable configuration for vault sync: a Settings root holds named SyncSetting entries, an
' admin-mode flag with its admin users, and the SyncUser account name and password. Each
' SyncSetting gathers the users and groups it targets, the files and folders to sync, overrides
' that pair a file or folder with a target folder path, a SyncOnce file list, and pre and post
' Script entries with a timeout and processes to kill on timeout. Constructors fill lists and
' nested objects with empty instances, so a new object needs no null checks on them.
Imports Autodesk.Connectivity.WebServices
Imports System.Xml.Serialization

<Serializable()> _
Public Class Settings
    Inherits dordaTo.Common.Settings.SettingsBase

    Public Sub New()
        MyBase.New()
        SyncSettings = New List(Of SyncSetting)
        AdminMode = False
        AdminUsers = New List(Of User)
        Me.SyncUser = New SyncUser
    End Sub
    ''' <summary>
    ''' A public field, unlike the properties around it; it starts as an empty list, so a new
    ''' Settings holds no sync setting until one is added.
    ''' </summary>
    Public SyncSettings As List(Of SyncSetting)
    Public Property AdminMode As Boolean
    Public Property AdminUsers As List(Of User)
    Public Property SyncUser As SyncUser
End Class
<Serializable()> _
Public Class SyncSetting


    Public Sub New()
        MyBase.New()
        ' New entries are named Default, the same name SyncState in SettingsLocal starts with, and
        ' LastConfigChangeID starts at 0.
        Name = "Default"
        LastConfigChangeID = 0
        SyncOnLogOn = False
        SyncOnLogOnAlways = False
        SupressSyncSuccessDialog = False
        Users = New List(Of User)
        Groups = New List(Of Group)
        Files = New List(Of File)
        Folders = New List(Of Folder)
        FileOverrides = New List(Of FileOverride)
        FolderOverrides = New List(Of FolderOverride)
        SyncOnce = New List(Of File)
        ScriptPre = New Script
        ScriptPost = New Script
    End Sub
    Public Property Name As String
    Public Property LastConfigChangeID As Integer
    Public Property SyncOnLogOn As Boolean
    Public Property SyncOnLogOnAlways As Boolean
    Public Property SupressSyncSuccessDialog As Boolean
    Public Property Users As List(Of User)
    Public Property Groups As List(Of Group)
    Public Property Files As List(Of File)
    Public Property Folders As List(Of Folder)
    Public Property FileOverrides As List(Of FileOverride)
    Public Property FolderOverrides As List(Of FolderOverride)
    Public Property SyncOnce As List(Of File)

    Public Property ScriptPre As Script
    Public Property ScriptPost As Script

    ''' <summary>
    ''' Returns Name, so list boxes and other controls that show objects through ToString display
    ''' the setting's name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
<Serializable()> _
Public Class Process
    Public Sub New()
        Name = "JobProcessor"
    End Sub
    Public Property Name As String
End Class

<Serializable()> _
Public Class Script
    Public Sub New()
        Path = String.Empty
        TimeOut = 10
        TimeOutKillProcesses = New List(Of Process)
    End Sub
    Public Property Path As String
    Public Property TimeOut As Integer
    Public Property TimeOutKillProcesses As List(Of Process)
End Class

<Serializable()> _
Public Class SyncUser
    Public Sub New()
        Name = String.Empty
        Password = String.Empty
    End Sub
    Public Property Name As String
    Public Property Password As String
End Class

<Serializable()> _
Public Class User
    Public Sub New()
        Name = String.Empty
        ID = -1
    End Sub
    Public Property Name As String
    Public Property ID As Integer
End Class

<Serializable()> _
Public Class Group
    Public Sub New()
        Name = String.Empty
        ID = -1
    End Sub
    Public Property Name As String
    Public Property ID As Integer
End Class

<Serializable()> _
Public Class FileOverride
    Public Sub New()
        TargetFolder = String.Empty
    End Sub
    ''' <summary>
    ''' File is not set by the constructor and stays Nothing until assigned; only TargetFolder gets
    ''' an empty default.
    ''' </summary>
    Public Property File As File
    Public Property TargetFolder As String
End Class

<Serializable()> _
Public Class FolderOverride
    Public Sub New()
        TargetFolder = String.Empty
    End Sub
    Public Property Folder As Folder
    Public Property TargetFolder As String
End Class
