' Keeps user settings in an in-memory dictionary that is filled from, and written back to, a fixed
' registry subkey under HKEY_CURRENT_USER. A shared array of Setting definitions drives the class.
' Load walks that array to read each key or fall back to its default. The indexer uses it to
' coerce integer settings, and InitDefDict groups it by category for listing. Reads through the
' indexer load lazily on first use, while writes only touch the dictionary until Save pushes every
' entry to the registry. Static helpers also run the base ROM file picker and remember its folder
' in the global configuration.
Imports System.ComponentModel
Imports Microsoft.Win32

Namespace Configuration
    Public Class Config
        Inherits Component

#Region "Properties"
        ''' <summary>
        ''' Relative to HKEY_CURRENT_USER; the RegKey getter opens it, or creates it when it cannot
        ''' be opened.
        ''' </summary>
        Private Const RegPath As String = "SOFTWARE\Pelsato\SMME"

        ''' <summary>
        ''' Reset to False by the constructor and carried over by Copy.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Private Property IsDirty As Boolean

        <Browsable(False)>
        <Obsolete("Unused")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property AutoFlush As Boolean

        ''' <summary>
        ''' Opened lazily and cached in _RegKey, so Load and Save reuse one writable handle. If
        ''' opening with write access throws, the error is swallowed and the getter falls through to
        ''' CreateSubKey. The same fallback covers a subkey that does not exist yet, where
        ''' OpenSubKey returns Nothing.
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Private Property RegKey As RegistryKey
            Get
                If _RegKey Is Nothing Then
                    Try
                        _RegKey = Registry.CurrentUser.OpenSubKey(RegPath, True)
                    Catch ex As Exception

                    End Try
                    If _RegKey Is Nothing Then
                        _RegKey = Registry.CurrentUser.CreateSubKey(RegPath,
                                                                    RegistryKeyPermissionCheck.Default)
                    End If
                End If
                Return _RegKey
            End Get
            Set(value As RegistryKey)
                ' Only a different key replaces the cached one. The old handle is closed and
                ' disposed first so it is not left open, and errors from either call are ignored.
                If Not value.Equals(_RegKey) AndAlso Not Object.ReferenceEquals(value, _RegKey) Then
                    If _RegKey IsNot Nothing Then
                        Try
                            _RegKey.Close()
                        Catch ex As Exception

                        End Try
                        Try
                            _RegKey.Dispose()
                        Catch ex As Exception

                        End Try
                    End If
                    _RegKey = value
                End If
            End Set
        End Property
        Private _RegKey As RegistryKey

        ''' <summary>
        ''' Key-to-value store for this instance. Entries come from Load or the indexer setter, and
        ''' Save writes exactly these keys.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Private Property Values As Dictionary(Of String, Object)

        ''' <summary>
        ''' Set True by Load and by Copy; while False, the first indexer read triggers Load.
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Private Property IsLoaded As Boolean

        ''' <summary>
        ''' A read of a key with no entry returns Nothing, which the typed wrappers below turn into
        ''' False, 0 or Nothing through VB's implicit conversion.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Default Public Property Setting(Key As String) As Object
            Get
                If Not IsLoaded Then
                    Load()
                End If
                If Values.ContainsKey(Key) Then
                    Return Values(Key)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Object)
                ' A defined Integer setting is forced through CInt, so the string "42" is stored
                ' as the Integer 42 and Save later writes it as a number. Nothing becomes 0, and
                ' non-numeric text makes CInt throw. Keys with no definition are stored exactly as
                ' given.
                If AllDefsDict.ContainsKey(Key) Then
                    Select Case AllDefsDict(Key).Type
                        Case Configuration.Setting.SettingTypes.Integer
                            value = CInt(value)
                    End Select
                End If
                If Values.ContainsKey(Key) Then
                    Values(Key) = value
                Else
                    Values.Add(Key, value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Every definition across all categories; Load and InitDefDict both iterate this array.
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Shared ReadOnly Property Definitions As Setting()
            Get
                Return SettingsDefinitions
            End Get
        End Property
        ''' <summary>
        ''' An unknown category yields an empty array rather than Nothing, so callers can loop over
        ''' the result without a check.
        ''' </summary>
        Public Shared ReadOnly Property Definitions(Category As String) As Setting()
            Get
                If DefinitionDict.ContainsKey(Category) Then
                    Return DefinitionDict(Category)
                Else
                    Return {}
                End If
            End Get
        End Property

        ''' <summary>
        ''' Maps a category name to that category's definitions. It is built together with
        ''' AllDefsDict by InitDefDict on first access of either.
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Private Shared ReadOnly Property DefinitionDict As Dictionary(Of String, Setting())
            Get
                If _DefinitionDict Is Nothing Then
                    InitDefDict()
                End If
                Return _DefinitionDict
            End Get
        End Property
        Private Shared _DefinitionDict As Dictionary(Of String, Setting())

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Private Shared ReadOnly Property AllDefsDict As Dictionary(Of String, Setting)
            Get
                If _AllDefsDict Is Nothing Then
                    InitDefDict()
                End If
                Return _AllDefsDict
            End Get
        End Property
        ''' <summary>
        ''' Keyed by Setting.Key; the indexer setter looks up a setting's type here.
        ''' </summary>
        Private Shared _AllDefsDict As Dictionary(Of String, Setting)

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Public Shared ReadOnly Property Categories As String()
            Get
                Return DefinitionDict.Keys.ToArray
            End Get
        End Property

        ''' <summary>
        ''' Each typed property from here on wraps the indexer using its own name as the key, so
        ''' reads share the lazy load and writes share the integer coercion. A missing Boolean reads
        ''' as False, a missing Integer as 0 and a missing String as Nothing.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Public Property BaseRomPath As String
            Get
                Return Setting("BaseRomPath")
            End Get
            Set(value As String)
                Setting("BaseRomPath") = value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Public Property SpcPlayerPath As String
            Get
                Return Setting("SpcPlayerPath")
            End Get
            Set(value As String)
                Setting("SpcPlayerPath") = value
            End Set
        End Property

        Public Property ProjectsFolderPath As String
            Get
                Return Setting("ProjectsFolderPath")
            End Get
            Set(value As String)
                Setting("ProjectsFolderPath") = value
            End Set
        End Property

        Public Property Author As String
            Get
                Return Setting("Author")
            End Get
            Set(value As String)
                Setting("Author") = value
            End Set
        End Property

        Public Property LastFolder_ROMs As String
            Get
                Return Setting("LastFolder_ROMs")
            End Get
            Set(value As String)
                Setting("LastFolder_ROMs") = value
            End Set
        End Property

        Public Property LastFolder_Projects As String
            Get
                Return Setting("LastFolder_Projects")
            End Get
            Set(value As String)
                Setting("LastFolder_Projects") = value
            End Set
        End Property

        Public Property LastFolder_SoundFiles As String
            Get
                Return Setting("LastFolder_SoundFiles")
            End Get
            Set(value As String)
                Setting("LastFolder_SoundFiles") = value
            End Set
        End Property

        Public Property LastFolder_SPCFiles As String
            Get
                Return Setting("LastFolder_SPCFiles")
            End Get
            Set(value As String)
                Setting("LastFolder_SPCFiles") = value
            End Set
        End Property

        Public Property LastFolder_Export As String
            Get
                Return Setting("LastFolder_Export")
            End Get
            Set(value As String)
                Setting("LastFolder_Export") = value
            End Set
        End Property

        Public Property LastProjectItem As String
            Get
                Return Setting("LastProjectItem")
            End Get
            Set(value As String)
                Setting("LastProjectItem") = value
            End Set
        End Property

        Public Property LastEventView As Integer
            Get
                Return Setting("LastEventView")
            End Get
            Set(value As Integer)
                Setting("LastEventView") = value
            End Set
        End Property

        Public Property PatternOverlap As Boolean
            Get
                Return Setting("PatternOverlap")
            End Get
            Set(value As Boolean)
                Setting("PatternOverlap") = value
            End Set
        End Property

        Public Property ImportDeleteUnused As Boolean
            Get
                Return Setting("ImportDeleteUnused")
            End Get
            Set(value As Boolean)
                Setting("ImportDeleteUnused") = value
            End Set
        End Property

        Public Property ExportAsync As Boolean
            Get
                Return Setting("ExportAsync")
            End Get
            Set(value As Boolean)
                Setting("ExportAsync") = value
            End Set
        End Property

        Public Property ExportSkipLengthChecks As Boolean
            Get
                Return Setting("ExportSkipLengthChecks")
            End Get
            Set(value As Boolean)
                Setting("ExportSkipLengthChecks") = value
            End Set
        End Property

        Public Property ExportSupressWarnings As Boolean
            Get
                Return Setting("ExportSupressWarnings")
            End Get
            Set(value As Boolean)
                Setting("ExportSupressWarnings") = value
            End Set
        End Property

        Public Property ExportPadding As Boolean
            Get
                Return Setting("ExportPadding")
            End Get
            Set(value As Boolean)
                Setting("ExportPadding") = value
            End Set
        End Property

        Public Property ExportAutoEvents As Boolean
            Get
                Return Setting("ExportAutoEvents")
            End Get
            Set(value As Boolean)
                Setting("ExportAutoEvents") = value
            End Set
        End Property

        Public Property SnapMode As Integer
            Get
                Return Setting("SnapMode")
            End Get
            Set(value As Integer)
                Setting("SnapMode") = value
            End Set
        End Property

        Public Property SnapOn As Boolean
            Get
                Return Setting("SnapOn")
            End Get
            Set(value As Boolean)
                Setting("SnapOn") = value
            End Set
        End Property

        Public Property FormSize As String
            Get
                Return Setting("FormSize")
            End Get
            Set(value As String)
                Setting("FormSize") = value
            End Set
        End Property
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Loads from the registry at once, so a new instance reflects the saved settings.
        ''' </summary>
        Public Sub New()
            Me.New(False)
        End Sub

        ''' <summary>
        ''' With DontLoad True, Values stays empty and IsLoaded stays False; Copy uses this to skip
        ''' a registry read whose results it would overwrite anyway.
        ''' </summary>
        Private Sub New(DontLoad As Boolean)
            IsLoaded = False
            Values = New Dictionary(Of String, Object)
            If Not DontLoad Then
                Load()
            End If
            IsDirty = False
        End Sub
#End Region

#Region "Settings"
        ''' <summary>
        ''' Replaces all in-memory values, so any key that is not in the definitions is dropped by
        ''' the Clear. A registry value that is missing falls back to the definition's default.
        ''' </summary>
        Public Sub Load()
            Values.Clear()

            For Each Def In Definitions
                Dim Value = RegKey.GetValue(Def.Key)

                If Value Is Nothing Then
                    Value = Def.DefaultValue
                ElseIf Def.Type = Configuration.Setting.SettingTypes.Boolean Then
                    Value = Boolean.Parse(Value)
                End If

                ' Goes through the indexer so integer definitions are coerced exactly as user
                ' writes are.
                Me.Setting(Def.Key) = Value
            Next
            IsLoaded = True
        End Sub

        ''' <summary>
        ''' Writes every entry, not just changed ones. An entry holding Nothing deletes its registry
        ''' value, and the False argument stops a value that is already missing from raising an
        ''' error. IsDirty is left as it was.
        ''' </summary>
        Public Sub Save()
            For Each Key In Values.Keys
                If Values(Key) IsNot Nothing Then
                    RegKey.SetValue(Key, Values(Key))
                Else
                    RegKey.DeleteValue(Key, False)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds a separate dictionary with the same entries. The entries are assigned by
        ''' reference, so a mutable value object would be shared between the two instances.
        ''' </summary>
        Public Function Copy() As Config
            Dim newConfig As Config = New Config(True)
            For Each Key In Values.Keys
                newConfig.Setting(Key) = Values(Key)
            Next
            newConfig.IsDirty = Me.IsDirty
            ' Marked as loaded so the copy's first read does not call Load and replace the copied
            ' values with what is in the registry.
            newConfig.IsLoaded = True

            Return newConfig
        End Function
#End Region

#Region "Definitions"
        ''' <summary>
        ''' Builds both lookup tables in one pass over Definitions, appending each definition to its
        ''' category's list and indexing it by key. A duplicate key makes Dictionary.Add throw, so
        ''' keys must be unique across all categories. The category lists are then turned into
        ''' arrays.
        ''' </summary>
        Public Shared Sub InitDefDict()
            Dim ListDict = New Dictionary(Of String, List(Of Setting))

            _AllDefsDict = New Dictionary(Of String, Setting)
            For Each Def In Config.Definitions
                If Not ListDict.ContainsKey(Def.Category) Then
                    ListDict.Add(Def.Category, New List(Of Setting))
                End If
                ListDict(Def.Category).Add(Def)
                _AllDefsDict.Add(Def.Key, Def)
            Next

            ' _DefinitionDict is assigned before the loop below, so the DefinitionDict property
            ' used there returns this new dictionary instead of re-entering InitDefDict.
            _DefinitionDict = New Dictionary(Of String, Setting())
            For Each Category In ListDict.Keys
                DefinitionDict.Add(Category, ListDict(Category).ToArray)
            Next

            ListDict.Clear()
        End Sub

        ''' <summary>
        ''' Shows an open dialog for .smc/.sfc files and returns its result. On OK, Path receives
        ''' the chosen file and the file's folder is stored in GlobalConfig.LastFolder_ROMs for the
        ''' next browse.
        ''' </summary>
        Private Shared Function BrowseForBaseRomDialog(ByRef Path As String) As DialogResult
            Using Dialog = New OpenFileDialog
                Const NewTitle As String = "Open ROM File"
                Const NewFilter As String = "ROM Files (*.smc;*.sfc)|*.smc;*.sfc|All Files (*.*)|*.*"
                Const NewFilterIndex As Integer = 0
                Const NewDefaultExt As String = "smc"
                With Dialog
                    .Title = NewTitle
                    .Filter = NewFilter
                    .FilterIndex = NewFilterIndex
                    .DefaultExt = NewDefaultExt
                    .InitialDirectory = EEV(GlobalConfig.LastFolder_ROMs)
                    ' A non-empty Path takes priority over the remembered folder. If
                    ' GetDirectoryName rejects the path, for example over invalid characters, the
                    ' remembered folder stays.
                    If Not String.IsNullOrEmpty(Path) Then
                        Try
                            .InitialDirectory = IO.Path.GetDirectoryName(Path)
                        Catch ex As Exception

                        End Try
                    End If

                    Dim Result = .ShowDialog

                    If Result = DialogResult.OK Then
                        GlobalConfig.LastFolder_ROMs = IO.Path.GetDirectoryName(.FileName)
                        Path = .FileName
                    End If

                    Return Result
                End With
            End Using
        End Function

        ''' <summary>
        ''' Only OK gives True; Cancel and any other result give False and leave Path unchanged.
        ''' </summary>
        Public Shared Function BrowseForBaseRom(ByRef Path As String) As Boolean
            Select Case BrowseForBaseRomDialog(Path)
                Case DialogResult.OK
                    Return True
                Case DialogResult.Cancel
                    Return False
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Starts from the global BaseRomPath when one is set, and returns the chosen path, or
        ''' Nothing when the dialog is not confirmed.
        ''' </summary>
        <Obsolete("Unused")>
        Public Shared Function BrowseForBaseRomPath() As String
            Dim Path As String = ""

            If GlobalConfig IsNot Nothing AndAlso Not String.IsNullOrEmpty(GlobalConfig.BaseRomPath) Then
                Path = GlobalConfig.BaseRomPath
            End If

            If BrowseForBaseRom(Path) Then
                Return Path
            Else
                Return Nothing
            End If
        End Function

        <Obsolete("Unused")>
        Public Shared Function EncodeLayoutSettings(Settings As LayoutSettings) As String
            Dim sb = New System.Text.StringBuilder()
            Dim le = Settings.LayoutEngine

            le = Nothing

            Return sb.ToString()
        End Function

        <Obsolete("Unused")>
        Public Shared Function DecodeLayoutSettings(Settings As String) As LayoutSettings
            Return Nothing
        End Function
#End Region

    End Class
End Namespace
