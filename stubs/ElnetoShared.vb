' Stand-in for the maker's shared library (ElnetoShared), which cannot be had here: the utility
' module, the log, keyword lists, registry access, file lists and the SMTP-address helper that the
' add-in calls, written from their callers. No volume licence is to be had here, so the licence
' lookup finds none.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

Namespace ElnetoShared

    Public Enum CompareResult
        NotFound = 0
        Found = 1
    End Enum

    Public Module CYSUtil

        ''' <summary>The application name the settings are kept under.</summary>
        Public Function YSUtil_GetAppTitle() As String
            Return "Elneto Software"
        End Function

        ''' <summary>The data folder, ending with a path separator and created when missing: the setting
        ''' AppDataFolder (section ElnetoSoftware), else the maker's folder in the user's application data.
        ''' The callers' flag changes nothing here.</summary>
        Public Function YSUtil_GetAppDataFolder(Optional ByVal flag As Boolean = False) As String
            Dim folder As String = GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "AppDataFolder", "")
            If folder = "" Then folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Elneto Software")
            If Not folder.EndsWith(Path.DirectorySeparatorChar) AndAlso Not folder.EndsWith("\") Then folder &= Path.DirectorySeparatorChar
            Directory.CreateDirectory(folder)
            Return folder
        End Function

        ''' <summary>Logs the message, shows it and returns the answer.</summary>
        Public Function YSUtil_MsgBox(message As String, Optional style As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional title As String = "") As MsgBoxResult
            Call New CLog().SaveMessage(title, "YSUtil_MsgBox", message, False)
            Return MsgBox(message, style, title)
        End Function

        ''' <summary>Found when the text matches the pattern, whose * and ? are wildcards, ignoring case.</summary>
        Public Function YSUtil_Compare(text As String, pattern As String) As CompareResult
            Dim expression As String = "^" & Regex.Escape(pattern).Replace("\*", ".*").Replace("\?", ".") & "$"
            Return If(Regex.IsMatch(If(text, ""), expression, RegexOptions.IgnoreCase Or RegexOptions.Singleline), CompareResult.Found, CompareResult.NotFound)
        End Function

        Public Sub YSUtil_DestroyComObject(comObject As Object)
            If comObject IsNot Nothing AndAlso Marshal.IsComObject(comObject) Then Marshal.ReleaseComObject(comObject)
        End Sub

        Public Sub YSUtil_DeleteFile(fileName As String)
            If File.Exists(fileName) Then File.Delete(fileName)
        End Sub

        ''' <summary>The module's strings in the user's language; no language pack ships here, so there are none.</summary>
        Public Sub YSUtil_LoadLanguageStrings(ByRef langStrings As Dictionary(Of String, String), section As String)
            langStrings = New Dictionary(Of String, String)
        End Sub

        ''' <summary>The language string of that control id, "" when there is none.</summary>
        Public Function YSUtil_GetHelpForControl(langStrings As Dictionary(Of String, String), controlId As String) As String
            Dim text As String = ""
            If langStrings IsNot Nothing AndAlso langStrings.TryGetValue(controlId, text) Then Return text
            Return ""
        End Function

        ''' <summary>The maker's theme is not to be had here; the form keeps its own look.</summary>
        Public Sub YSUtil_SetTheme(form As Form)
        End Sub

        Public Sub YSUtil_CenterForm(form As Form)
            Dim area As Drawing.Rectangle = Screen.FromControl(form).WorkingArea
            form.Location = New Drawing.Point(area.Left + (area.Width - form.Width) \ 2, area.Top + (area.Height - form.Height) \ 2)
        End Sub

        ''' <summary>The customer named by a volume licence. No volume licence is to be had here, so there is
        ''' never a customer: always "".</summary>
        Public Function YSUtil_GetUserNameFromVolumeLicenses() As String
            Return ""
        End Function

    End Module

    Public Class CLog
        ''' <summary>Appends a dated line to the log file: the setting LogFilePathName (section
        ''' ElnetoSoftware), else ElnetoSoftwareLog.txt in the data folder. The callers' flag changes nothing here.</summary>
        Public Sub SaveMessage(section As String, functionName As String, message As String, flag As Boolean)
            Dim logFile As String = GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "LogFilePathName", "")
            If logFile = "" Then logFile = YSUtil_GetAppDataFolder() & "ElnetoSoftwareLog.txt"
            File.AppendAllText(logFile, $"{Now:yyyy-MM-dd HH:mm:ss} [{section}] {functionName}: {message}{Environment.NewLine}")
        End Sub
    End Class

    ''' <summary>A list of phrases split on a delimiter, trimmed, empty ones dropped.</summary>
    Public Class CKeywords
        Private m_phrases As New List(Of String)

        Public Property KeywordListDelimiter As String = ";"

        Public Property KeywordList As String
            Get
                Return String.Join(KeywordListDelimiter, m_phrases)
            End Get
            Set(value As String)
                m_phrases = If(value, "").Split({KeywordListDelimiter}, StringSplitOptions.None).Select(Function(phrase) phrase.Trim()).Where(Function(phrase) phrase <> "").ToList()
            End Set
        End Property

        Public ReadOnly Property PhraseCount As Integer
            Get
                Return m_phrases.Count
            End Get
        End Property

        ''' <summary>The phrase at that 0-based index.</summary>
        Public Function PhraseItem(index As Integer) As String
            Return m_phrases(index)
        End Function
    End Class

    Public Class CRegistry
        Private m_key As RegistryKey

        ''' <summary>Opens a key of that hive: 0 on success, 2 when it is missing.</summary>
        Public Function OpenKey(subKey As String, hive As RegistryHive, permission As RegistryKeyPermissionCheck) As Integer
            m_key = RegistryKey.OpenBaseKey(hive, RegistryView.Default).OpenSubKey(subKey, permission)
            Return If(m_key Is Nothing, 2, 0)
        End Function

        Public Function GetString(name As String, defaultValue As Object) As String
            If m_key Is Nothing Then Return CStr(defaultValue)
            Return CStr(m_key.GetValue(name, defaultValue))
        End Function

        Public Sub PutString(name As String, value As Object)
            m_key.SetValue(name, CStr(value))
        End Sub

        Public Function GetLong(name As String, defaultValue As Integer) As Integer
            If m_key Is Nothing Then Return defaultValue
            Return CInt(m_key.GetValue(name, defaultValue))
        End Function

        Public Sub CloseKey()
            If m_key IsNot Nothing Then m_key.Close()
            m_key = Nothing
        End Sub
    End Class

    ''' <summary>The names of the files in a folder that fit a mask, listed once at the first look.</summary>
    Public Class CFileList
        Private m_names As String()

        Public Property FileNameMask As String = "*.*"
        Public Property FolderName As String = ""

        Public ReadOnly Property FileCount As Integer
            Get
                Return Names().Length
            End Get
        End Property

        Public Function FileName(index As Integer) As String
            Return Names()(index)
        End Function

        Private Function Names() As String()
            If m_names Is Nothing Then m_names = Directory.GetFiles(FolderName, FileNameMask).Select(Function(file) Path.GetFileName(file)).ToArray()
            Return m_names
        End Function
    End Class

    Public Class CExtendedMAPIProperties
        Public Function GetSMTPAddress(addressEntry As Redemption.RDOAddressEntry) As String
            Return addressEntry.SMTPAddress
        End Function

        ''' <summary>Wraps an Outlook item for safe access on Outlook 2003 and older; the Outlook
        ''' stand-in's items need no wrapper, so the item comes back as it is.</summary>
        Public Function SafeCreateObject(item As Object) As Object
            Return item
        End Function
    End Class

End Namespace
