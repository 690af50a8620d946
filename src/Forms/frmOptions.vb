' Implements an options dialog that lists configuration categories in a ListView and shows the
' selected category's settings in a PropertyGrid. On load it stores a copy of the global config in
' the shared TempConfig, fills the list and selects "General". Selecting a category builds a new
' type descriptor for the grid and widens the name column to fit the longest setting name. OK
' copies TempConfig back into the global config, saves it and closes the form.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Reflection
Imports SMME.Configuration

Namespace Forms
Public Class frmOptions

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    <Browsable(False)>
    Public Shared Property TempConfig As Config

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property TypeDesc As SmmeTypeDescriptor

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.[Hidden])>
    Private Property IsDirty As Boolean

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.[Hidden])>
    Private Property LoadedCategory As String

    ''' <summary>
    ''' Shortcut to the GlobalConfig property. Encapsulates a lot of references.
    ''' </summary>
    ''' <value>Return Globals.GlobalConfig.</value>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Private ReadOnly Property cfg As Config
        Get
            Return Globals.GlobalConfig
        End Get
    End Property

#Region "Form Initialization"
    Private Sub OnFrmOptionsLoad(sender As Object, e As EventArgs) Handles Me.Load
        ' State is reset on every load, so reopening the dialog starts again from the current
        ' global config.
        LoadedCategory = Nothing
        IsDirty = False
        TempConfig = Globals.GlobalConfig.Copy()
        InitNew()

        ' Selecting the item raises ItemSelectionChanged, which loads that category into the grid;
        ' without "General" the grid stays empty until the user clicks a category.
        If lvCategories.Items.ContainsKey("General") Then
            lvCategories.Items("General").Selected = True
        End If

    End Sub

    Private Sub InitNew()
        lvCategories.Items.Clear()
        For Each catName As String In Config.Categories
            ' The check is upper-cased, so "hidden" in any letter case is skipped.
            If catName.ToUpper() = "HIDDEN" Then Continue For 'don't show that category on the UI

            ' Setting Name to the category makes the key lookup in the Load handler work.
            Dim item As New ListViewItem(catName) With {.Name = catName} ' with initializer list
            lvCategories.Items.Add(item)


        Next
        lvCategories.Sort()
    End Sub
#End Region

#Region "Form Event Handlers"

#End Region

#Region "Management and attribute loader"

    Private Sub OnOKClick(sender As Object, e As EventArgs) Handles btnOK.Click
        SaveOptionsNew()
        Me.Close()
    End Sub

#End Region

#Region "Config Management"
    Private Sub SaveOptionsNew()
        ' It is copied again, so later edits to TempConfig do not reach the saved global config.
        GlobalConfig = TempConfig.Copy()
        GlobalConfig.Save()
    End Sub
#End Region

#Region "Category Management"
    Private Sub LoadCategory(Category As String)
        TypeDesc = New SmmeTypeDescriptor(Category)
        pgSettings.SelectedObject = TypeDesc
        LoadedCategory = Category
        AutoSizePropertyGridColumns()
    End Sub

    ''' <summary>
    ''' Use reflection to adjust the width of the properties/values column in the grid.
    ''' </summary>
    Private Sub AutoSizePropertyGridColumns()
        Dim preferredWidths As New List(Of String)
        ' The width never drops below 10 px; for example, a longest name of 140 px puts the
        ' splitter at 140 + 28 = 168.
        Dim maxTextWidth As Integer = 10
        ' This reads LoadedCategory, so LoadCategory must set it before calling this method.
        For Each Setting As Setting In Config.Definitions(LoadedCategory)
            Dim w As Integer = TextRenderer.MeasureText(Setting.FriendlyName, pgSettings.Font).Width
            If w > maxTextWidth Then maxTextWidth = w
        Next
        SizePropertyGridColumns(Me.pgSettings, maxTextWidth + 28)
    End Sub

    Private Sub SizePropertyGridColumns(ByVal pg As PropertyGrid, ByVal width As Integer)
        If pg Is Nothing Then Return
        Dim type As Type = pg.GetType()
        ' These are non-public PropertyGrid members; if a lookup returns Nothing, the method
        ' leaves the default splitter position.
        Dim info As FieldInfo = type.GetField("gridView", BindingFlags.NonPublic Or BindingFlags.Instance)
        If info Is Nothing Then Return
        Dim ctrl As Control = DirectCast(info.GetValue(pg), Control)
        If ctrl Is Nothing Then Return
        Dim mi As MethodInfo = ctrl.GetType().GetMethod("MoveSplitterTo", BindingFlags.NonPublic Or BindingFlags.Instance)
        If mi Is Nothing Then Return
        mi.Invoke(ctrl, New Object() {width})
    End Sub

    <Obsolete()>
    Private Sub UnloadCategory()
        LoadedCategory = Nothing
        pgSettings.SelectedObject = Nothing
        TypeDesc = Nothing
    End Sub
#End Region


    Private Sub lvCategories_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles lvCategories.ItemSelectionChanged
        ' The event fires on deselection too; this guard ignores the case where nothing is left
        ' selected.
        If lvCategories.SelectedItems.Count > 0 Then
            LoadCategory(lvCategories.SelectedItems(0).Text)
        End If
    End Sub

    Private Sub lvCategories_Resize(sender As Object, e As EventArgs) Handles lvCategories.Resize
        ' The single column always spans the list's client width.
        lvCategories.Columns(0).Width = lvCategories.ClientSize.Width
    End Sub

    Private Sub pgSettings_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles pgSettings.PropertyValueChanged
        IsDirty = True
    End Sub
End Class
End Namespace
