' Keeps application settings in one in-memory JSON tree that is loaded from a single file when the
' object is built and written back only when Save is called. Each property reads a value under the
' "Timer", "vMix" or "General" group and falls back to a fixed default when the group or the key
' is absent. Setters create their group object on demand. They change only the in-memory tree, so
' callers must call Save to persist them. Load and Save report errors in a message box instead of
' throwing.
Imports System.Drawing
Imports System.IO
Imports System.Text.Json
Imports System.Text.Json.Nodes
Namespace GoStreamTimer
Public Class TimerSettingsManager

    Private ReadOnly filePath As String
    ''' <summary>
    ''' Root of the settings tree. Load replaces it with an empty JsonObject when the file is
    ''' missing or cannot be read or parsed.
    ''' </summary>
    Private jsonRoot As JsonNode

    Public Sub New(settingsFilePath As String)
        filePath = settingsFilePath
        ' Loading here makes every property usable right after construction, and a bad file yields
        ' defaults rather than an exception.
        Load()
    End Sub

    Private Sub Load()
        Try
            If File.Exists(filePath) Then
                jsonRoot = JsonNode.Parse(File.ReadAllText(filePath))
            Else
                jsonRoot = New JsonObject()
            End If
        Catch ex As Exception
            MessageBox.Show("Hiba a beállítások betöltésekor: " & ex.Message)
            ' Resetting to an empty object after a failure means every getter returns its default
            ' and setters start a fresh tree.
            jsonRoot = New JsonObject()
        End Try
    End Sub

    Public Sub Save()
        Try
            ' Rewrites the whole file with the entire tree, indented. Failures are only shown to
            ' the user, so the caller cannot tell whether the save succeeded.
            File.WriteAllText(filePath, jsonRoot.ToJsonString(New JsonSerializerOptions With {.WriteIndented = True}))
        Catch ex As Exception
            MessageBox.Show("Hiba a beállítások mentésekor: " & ex.Message)
        End Try
    End Sub

    ' ========== TIMER csoport ==========

    Public Property FontFamily As String
        Get
            ' A missing group or key makes the chain yield Nothing, so If returns "Arial". A
            ' present value of another JSON type makes GetValue throw.
            Return If(jsonRoot?("Timer")?("FontFamily")?.GetValue(Of String), "Arial")
        End Get
        Set(value As String)
            GetOrCreateTimerNode()("FontFamily") = value
        End Set
    End Property

    Public Property FontSize As Integer
        Get
            ' For a value type, the null-conditional chain yields Nullable(Of Integer), so an
            ' absent key gives 100 rather than 0.
            Return If(jsonRoot?("Timer")?("FontSize")?.GetValue(Of Integer), 100)
        End Get
        Set(value As Integer)
            GetOrCreateTimerNode()("FontSize") = value
        End Set
    End Property

    Public Property FontColor As Color
        Get
            Dim argb As JsonNode = jsonRoot?("Timer")?("ColorArgb")
            ' Colours are stored as the signed 32-bit result of ToArgb. For example, opaque white
            ' is stored as -1 and read back through FromArgb(-1).
            Return If(argb IsNot Nothing, Color.FromArgb(argb.GetValue(Of Integer)), Color.White)
        End Get
        Set(value As Color)
            GetOrCreateTimerNode()("ColorArgb") = value.ToArgb()
        End Set
    End Property

    Public Property SelectedImage As String
        Get
            Return If(jsonRoot?("Timer")?("SelectedImage")?.GetValue(Of String), "")
        End Get
        Set(value As String)
            GetOrCreateTimerNode()("SelectedImage") = value
        End Set
    End Property

    Public Property AlignCentre As Boolean
        Get
            Return If(jsonRoot?("Timer")?("AlignCentre")?.GetValue(Of Boolean), False)
        End Get
        Set(value As Boolean)
            GetOrCreateTimerNode()("AlignCentre") = value
        End Set
    End Property
    Public Property TimerFlashes As Boolean
        Get
            Return If(jsonRoot?("Timer")?("TimerFlashes")?.GetValue(Of Boolean), False)
        End Get
        Set(value As Boolean)
            GetOrCreateTimerNode()("TimerFlashes") = value
        End Set
    End Property

    Public Property PictureBoxBackColor As Color
        Get
            Dim argb As JsonNode = jsonRoot?("Timer")?("PictureBoxBackColor")
            Return If(argb IsNot Nothing, Color.FromArgb(argb.GetValue(Of Integer)), Color.Black)
        End Get
        Set(value As Color)
            GetOrCreateTimerNode()("PictureBoxBackColor") = value.ToArgb()
        End Set
    End Property


    ' ========== vMix csoport ==========

    Public Property GtzipPath As String
        Get
            Return If(jsonRoot?("vMix")?("GtzipPath")?.GetValue(Of String), "")
        End Get
        Set(value As String)
            GetOrCreateVmixNode()("GtzipPath") = value
        End Set
    End Property

    Public Property SelectedTextBlock As String
        Get
            Return If(jsonRoot?("vMix")?("SelectedTextBlock")?.GetValue(Of String), "")
        End Get
        Set(value As String)
            GetOrCreateVmixNode()("SelectedTextBlock") = value
        End Set
    End Property

    Public Property MmssToggle As Boolean
        Get
            Return If(jsonRoot?("vMix")?("MmssToggle")?.GetValue(Of Boolean), False)
        End Get
        Set(value As Boolean)
            GetOrCreateVmixNode()("MmssToggle") = value
        End Set
    End Property
    Public Property vMixEnableToggle As Boolean
        Get
            Return If(jsonRoot?("vMix")?("vMixEnableToggle")?.GetValue(Of Boolean), False)
        End Get
        Set(value As Boolean)
            GetOrCreateVmixNode()("vMixEnableToggle") = value
        End Set
    End Property

    Public Property NumberOfRuns As Integer
        Get
            ' Unlike the other properties, this value lives in the "General" group and defaults to
            ' 1.
            Return If(jsonRoot?("General")?("NumberOfRuns")?.GetValue(Of Integer), 1)
        End Get
        Set(value As Integer)
            GetOrCreateGeneralNode()("NumberOfRuns") = value
        End Set
    End Property

    Private Function GetOrCreateTimerNode() As JsonObject
        ' The null check covers only the root and the key. CType then requires an existing "Timer"
        ' value to be a JSON object.
        If jsonRoot?("Timer") Is Nothing Then
            jsonRoot("Timer") = New JsonObject()
        End If
        Return CType(jsonRoot("Timer"), JsonObject)
    End Function

    Private Function GetOrCreateVmixNode() As JsonObject
        If jsonRoot?("vMix") Is Nothing Then
            jsonRoot("vMix") = New JsonObject()
        End If
        Return CType(jsonRoot("vMix"), JsonObject)
    End Function

    Private Function GetOrCreateGeneralNode() As JsonObject
        If jsonRoot?("General") Is Nothing Then
            jsonRoot("General") = New JsonObject()
        End If
        Return CType(jsonRoot("General"), JsonObject)
    End Function


    Public Function GetInteger(key As String, Optional defaultValue As Integer = 0) As Integer
        ' Even a read creates the "Timer" group when it is absent, so GetInteger can change the
        ' tree that a later Save writes.
        Dim node = GetOrCreateTimerNode()
        Return If(node.ContainsKey(key), node(key).GetValue(Of Integer), defaultValue)
    End Function

    Public Sub SetInteger(key As String, value As Integer)
        ' This shares the "Timer" group with the typed properties, so a key such as "FontSize" set
        ' here is the same value those properties read.
        GetOrCreateTimerNode()(key) = value
    End Sub

End Class
End Namespace
