' Keeps localized texts in a ResourceDataset read from and saved to one XML file, and serves them
' for the active language. Load replaces the data and clears the active language, so Language must
' be set before TranslateForm or String, which throw LanguageNotSetException otherwise. Every
' lookup finds rows with DataTable.Select on escaped filters and adds them when missing, seeded
' with the current or default text, so even reads can make HasChanges true. Save merges only those
' changes into the file as it is on disk, then accepts them.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Thrown by TranslateForm and String while no language row has been chosen through Language.
''' </summary>
Public Class LanguageNotSetException
    Inherits ApplicationException
End Class

''' <summary>
''' LanguageChanged reaches COM sinks through ILocalizableStringResourceEvents, matched by name.
''' </summary>
<ComSourceInterfaces(GetType(ILocalizableStringResourceEvents))> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class LocalizableStringResource
    Implements ILocalizableStringResource
    Implements IDisposable

#Region "members"
    ''' <summary>
    ''' Holds all tables; created in the constructor, cleared and refilled by Load, released by
    ''' Dispose.
    ''' </summary>
    Private _Dataset As ResourceDataset
    ''' <summary>
    ''' Active language; Nothing until Language is set, and reset to Nothing by Load because its row
    ''' belongs to the cleared data.
    ''' </summary>
    Private _LanguageRow As ResourceDataset.LanguageRow

    Private _TraceOutput As System.Diagnostics.TextWriterTraceListener
    Private _DebugStream As IO.FileStream
    Private _TraceSwitch As System.Diagnostics.TraceSwitch
    ''' <summary>
    ''' Target of Save; set by Load even when the file does not exist, and by SaveAs.
    ''' </summary>
    Private _FileName As String
    ''' <summary>
    ''' Taken from application settings when the instance is created; afterwards changed only
    ''' through DefaultLanguage.
    ''' </summary>
    Private _defaultLanguage As String = My.Settings.DefaultLanguage
#End Region

#Region "Private Methods"
    Private Sub OpenTraceOutput()

        _TraceSwitch = New System.Diagnostics.TraceSwitch("DefaultSwitch", "Entire Application")

    End Sub

    Private Sub CloseTraceOutput()
    End Sub

    ''' <summary>
    ''' Doubles single quotes so a name such as O'Brien becomes O''Brien and stays inside the quoted
    ''' literal of a Select filter; Nothing is returned unchanged.
    ''' </summary>
    Private Shared Function EscapeFilterValue(ByVal value As String) As String
        If value Is Nothing Then
            Return value
        End If
        Return value.Replace("'", "''")
    End Function
#End Region

#Region "Methods"

    Public Sub Load(ByVal FileName As String) Implements ILocalizableStringResource.Load

        System.Diagnostics.Trace.TraceInformation(Me.GetType.Name + System.Reflection.MethodInfo.GetCurrentMethod.Name)

        ' A missing file is not an error: the current data and language stay, and only the file
        ' name is taken over.
        If IO.File.Exists(FileName) Then
            Try
                ' Reading into a separate dataset first means a file that fails to parse leaves
                ' the loaded data untouched; the error is traced and rethrown.
                Dim ds As ResourceDataset = New ResourceDataset
                ds.ReadXml(FileName)
                ' The old language row goes away with the cleared data, so Language has to be set
                ' again after loading.
                _LanguageRow = Nothing
                _Dataset.Clear()
                _Dataset.Merge(ds)
                ' Accepting the merged rows makes the freshly loaded state count as unchanged, so
                ' HasChanges stays False until rows are added or edited.
                _Dataset.AcceptChanges()
                ds.Dispose()
            Catch ex As Exception
                System.Diagnostics.Trace.TraceError(ex.Message)
                Throw ex
            End Try
        End If
        _FileName = FileName
    End Sub

    Public Sub Save() Implements ILocalizableStringResource.Save

        System.Diagnostics.Trace.TraceInformation(Me.GetType.Name + System.Reflection.MethodInfo.GetCurrentMethod.Name)

        ' Without a file name from Load or SaveAs there is nowhere to write, so an
        ' ApplicationException is thrown.
        If String.IsNullOrEmpty(_FileName) Then
            Throw New ApplicationException
        End If
        Try
            ' Only added, edited or deleted rows are taken and merged onto a fresh read of the
            ' file, so file content this instance never touched is kept.
            Dim changed As System.Data.DataSet = _Dataset.GetChanges()
            Dim original As System.Data.DataSet = New ResourceDataset
            original.ReadXml(_FileName)

            Try

                ' GetChanges returns Nothing when nothing changed; the file is then rewritten with
                ' its own content.
                If changed IsNot Nothing Then original.Merge(changed)

            Catch ex As Exception

                System.Diagnostics.Trace.TraceError(ex.Message)
                Throw

            End Try

            original.WriteXml(_FileName)
            ' Accepting only after the write succeeded keeps the changes pending if writing fails,
            ' so a later Save tries them again.
            _Dataset.AcceptChanges()
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.Message)
            Throw ex
        End Try
    End Sub

    Public Sub SaveAs(ByVal FileName As String) Implements ILocalizableStringResource.SaveAs
        System.Diagnostics.Trace.TraceInformation(Me.GetType.Name + System.Reflection.MethodInfo.GetCurrentMethod.Name)
        ' Save reads the file at the new path before merging, so pending changes are written on
        ' top of whatever that file holds.
        _FileName = FileName
        Save()
    End Sub

    Public Sub TranslateForm(ByVal Form As IForm) Implements ILocalizableStringResource.TranslateForm
        System.Diagnostics.Trace.TraceInformation(Me.GetType.Name + System.Reflection.MethodInfo.GetCurrentMethod.Name)
        ' Captions and tooltips are stored per language, so without an active language there is no
        ' row to read or seed.
        If _LanguageRow Is Nothing Then
            Throw New LanguageNotSetException
        End If
        If Form Is Nothing Then
            Throw New ArgumentException
        End If

        Dim formFilter As System.Text.StringBuilder
        Dim formCaptionFilter As String
        Dim formRows As DataRow()
        Dim formRow As ResourceDataset.FormRow
        Dim formCaptionRows As DataRow()
        Dim formCaptionRow As ResourceDataset.FormCaptionRow

        formFilter = New System.Text.StringBuilder
        ' Filters name each column by its Caption, which equals the column name unless another
        ' caption is set; a form named Main gives a filter of the form <caption> = 'Main'.
        formFilter.Append(_Dataset.Form.NameColumn.Caption)
        formFilter.Append(" = '")
        formFilter.Append(EscapeFilterValue(Form.Name))
        formFilter.Append("'")
        formCaptionFilter = formFilter.ToString
        formRows = _Dataset.Form.Select(formCaptionFilter)
        formRow = Nothing
        ' Forms are keyed by name only; a form seen for the first time gets a new row, whose ID
        ' then links its captions and controls, so this step must come first.
        If formRows.Length = 0 Then
            formRow = _Dataset.Form.NewFormRow
            formRow.Name = Form.Name
            _Dataset.Form.AddFormRow(formRow)
        Else
            ' With duplicate names only the first matching row is used.
            formRow = CType(formRows(0), ResourceDataset.FormRow)
        End If

        formFilter = New System.Text.StringBuilder
        formFilter.Append(_Dataset.FormCaption.FormIDColumn.Caption)
        formFilter.Append(" = ")
        ' Numeric IDs are appended without quotes, giving a filter like <form ID caption> = 3 AND
        ' <language ID caption> = 1.
        formFilter.Append(formRow.ID.ToString)
        formFilter.Append(" AND ")
        formFilter.Append(_Dataset.FormCaption.LanguageIDColumn.Caption)
        formFilter.Append(" = ")
        formFilter.Append(_LanguageRow.ID)
        formCaptionFilter = formFilter.ToString()
        formCaptionRows = _Dataset.FormCaption.Select(formCaptionFilter)
        formCaptionRow = Nothing
        ' On first sight in this language the form's current caption is stored as the translation,
        ' so the first run records the design-time text and later runs apply whatever has been
        ' edited into the row.
        If formCaptionRows.Length = 0 Then
            formCaptionRow = _Dataset.FormCaption.NewFormCaptionRow
            formCaptionRow.FormID = formRow.ID
            formCaptionRow.LanguageID = _LanguageRow.ID
            formCaptionRow.Value = Form.Caption
            _Dataset.FormCaption.AddFormCaptionRow(formCaptionRow)
        Else
            formCaptionRow = CType(formCaptionRows(0), ResourceDataset.FormCaptionRow)
        End If
        ' A null stored value leaves the form's caption as it is.
        If Not formCaptionRow.IsValueNull() Then
            Form.Caption = formCaptionRow.Value
        End If

        ' Each control repeats three lookups: its own row by name within this form, then its
        ' caption and tooltip rows for the active language.
        For Each Control As IControl In Form.Controls

            Dim controlFilter As StringBuilder
            Dim controlRows As DataRow()
            Dim controlRow As ResourceDataset.FormControlRow
            controlFilter = New System.Text.StringBuilder
            controlFilter.Append(_Dataset.FormControl.NameColumn.Caption)
            controlFilter.Append(" = '")
            controlFilter.Append(EscapeFilterValue(Control.Name))
            controlFilter.Append("'")
            controlFilter.Append(" AND ")
            controlFilter.Append(_Dataset.FormControl.FormIDColumn.Caption)
            controlFilter.Append(" = ")
            ' Control names only need to be unique within one form, since the form ID is part of
            ' the filter.
            controlFilter.Append(formRow.ID.ToString)
            Dim controlFilterString As String = controlFilter.ToString()
            controlRows = _Dataset.FormControl.Select(controlFilterString)
            controlRow = Nothing
            If controlRows.Length = 0 Then
                controlRow = _Dataset.FormControl.NewFormControlRow
                controlRow.FormID = formRow.ID
                controlRow.Name = Control.Name
                _Dataset.FormControl.AddFormControlRow(controlRow)
            Else
                controlRow = CType(controlRows(0), ResourceDataset.FormControlRow)
            End If

            Dim controlCaptionFilter As StringBuilder
            Dim controlCaptionFilterString As String
            Dim controlCaptionRows As DataRow()
            Dim controlCaptionRow As ResourceDataset.ControlCaptionRow
            controlCaptionFilter = New System.Text.StringBuilder
            controlCaptionFilter.Append(_Dataset.ControlCaption.ControlIDColumn.Caption)
            controlCaptionFilter.Append(" = ")
            controlCaptionFilter.Append(controlRow.ID.ToString)
            controlCaptionFilter.Append(" AND ")
            controlCaptionFilter.Append(_Dataset.ControlCaption.LanguageIDColumn.ToString)
            controlCaptionFilter.Append(" = ")
            controlCaptionFilter.Append(_LanguageRow.ID)
            controlCaptionFilterString = controlCaptionFilter.ToString()
            controlCaptionRows = _Dataset.ControlCaption.Select(controlCaptionFilterString)
            controlCaptionRow = Nothing
            ' As with the form caption, a missing row is seeded from the control's current text: a
            ' button showing OK under a new language gets a row holding OK and keeps showing OK.
            If controlCaptionRows.Length = 0 Then
                controlCaptionRow = _Dataset.ControlCaption.NewControlCaptionRow
                controlCaptionRow.ControlID = controlRow.ID
                controlCaptionRow.LanguageID = _LanguageRow.ID
                controlCaptionRow.Value = Control.Caption
                _Dataset.ControlCaption.AddControlCaptionRow(controlCaptionRow)
            Else
                controlCaptionRow = CType(controlCaptionRows(0), ResourceDataset.ControlCaptionRow)
            End If
            If Not controlCaptionRow.IsValueNull() Then
                Control.Caption = controlCaptionRow.Value
            End If

            Dim controlTooltipFilter As StringBuilder
            Dim controlTooltipFilterString As String
            Dim controlTooltipRows As DataRow()
            Dim controlTooltipRow As ResourceDataset.ControlTooltipRow
            controlTooltipFilter = New System.Text.StringBuilder
            controlTooltipFilter.Append(_Dataset.ControlTooltip.ControlIDColumn.Caption)
            controlTooltipFilter.Append(" = ")
            controlTooltipFilter.Append(controlRow.ID.ToString)
            controlTooltipFilter.Append(" AND ")
            controlTooltipFilter.Append(_Dataset.ControlTooltip.LanguageIDColumn.ToString)
            controlTooltipFilter.Append(" = ")
            controlTooltipFilter.Append(_LanguageRow.ID)
            controlTooltipFilterString = controlTooltipFilter.ToString()
            controlTooltipRows = _Dataset.ControlTooltip.Select(controlTooltipFilterString)
            controlTooltipRow = Nothing
            ' Tooltips follow the same rule, seeded from the control's current tooltip.
            If controlTooltipRows.Length = 0 Then
                controlTooltipRow = _Dataset.ControlTooltip.NewControlTooltipRow
                controlTooltipRow.ControlID = controlRow.ID
                controlTooltipRow.LanguageID = _LanguageRow.ID
                controlTooltipRow.Value = Control.Tooltip
                _Dataset.ControlTooltip.AddControlTooltipRow(controlTooltipRow)
            Else
                controlTooltipRow = CType(controlTooltipRows(0), ResourceDataset.ControlTooltipRow)
            End If
            If Not controlTooltipRow.IsValueNull() Then
                Control.Tooltip = controlTooltipRow.Value
            End If
        Next
    End Sub

#End Region

#Region "Constructor & Destructor"
    ''' <summary>
    ''' The dataset starts empty; Load fills it and gives Save its file name.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Öffnen des Trace-Outputs
        Me.OpenTraceOutput()
        'Erstellen des Datensatzes
        Me._Dataset = New ResourceDataset()


    End Sub
#End Region

#Region "Propertys"
    ReadOnly Property FileName() As String
        Get
            Return _FileName
        End Get
    End Property

    ''' <summary>
    ''' Names come in the Language table's row order, including languages added by the Language
    ''' setter but not yet saved.
    ''' </summary>
    ReadOnly Property Languages() As String() Implements SolbeLia.ResourceManager.ILocalizableStringResource.Languages
        Get
            Dim result As List(Of String)

            result = New List(Of String)
            For Each row As ResourceDataset.LanguageRow In _Dataset.Language
                result.Add(row.Name)
            Next
            Return result.ToArray()
        End Get
    End Property

    ''' <summary>
    ''' Can be True after pure reads, because TranslateForm, String and the Language setter add rows
    ''' for anything missing.
    ''' </summary>
    ReadOnly Property HasChanges() As Boolean Implements SolbeLia.ResourceManager.ILocalizableStringResource.HasChanges
        Get
            Return _Dataset.HasChanges()

        End Get
    End Property

    Public Delegate Sub LanguageChangedHandler()

    ''' <summary>
    ''' Raised only by the Language setter, and only when the active row is replaced.
    ''' </summary>
    Public Event LanguageChanged As LanguageChangedHandler

    ''' <summary>
    ''' The EventArgs argument is not passed on; the event carries no data, matching the COM event
    ''' signature.
    ''' </summary>
    Protected Overridable Sub OnLanguageChanged(ByVal e As EventArgs)
        RaiseEvent LanguageChanged()
    End Sub

    ''' <summary>
    ''' Returns an empty string while no language is active.
    ''' </summary>
    Overridable Property Language() As String Implements SolbeLia.ResourceManager.ILocalizableStringResource.Language
        Get
            If _LanguageRow Is Nothing Then
                Return String.Empty
            Else
                Return _LanguageRow.Name
            End If
        End Get
        Set(ByVal value As String)
            'Wenn die Sprache noch nicht intialisiert ist oder das value nicht der aktuellen Sprache entspricht wird die Row richtig geladen 
            If (_LanguageRow Is Nothing) OrElse Not _LanguageRow.Name.Equals(value) Then
                'Den Filterstring erzeugen
                Dim languageFilter As System.Text.StringBuilder
                ' Nothing happens when the name equals the active one (compared case-sensitively);
                ' otherwise the language is looked up by its escaped name.
                Dim languageFilterString As String
                Dim languageRows As System.Data.DataRow()
                languageFilter = New System.Text.StringBuilder
                languageFilter.Append(_Dataset.Language.NameColumn.Caption)
                languageFilter.Append(" = '")
                languageFilter.Append(EscapeFilterValue(value))
                languageFilter.Append("'")
                languageFilterString = languageFilter.ToString()
                languageRows = _Dataset.Language.Select(languageFilterString)
                'testen ob erwener rückgabewert kleiner 1 ist
                If languageRows.Length = 0 Then
                    'neuer wert hinzufügen
                    _LanguageRow = _Dataset.Language.NewLanguageRow()
                    ' An unknown name is added as a new language, so assigning any string makes it
                    ' active and lists it in Languages; both this and the existing-row case raise
                    ' LanguageChanged.
                    _LanguageRow.Name = value
                    _Dataset.Language.AddLanguageRow(_LanguageRow)
                    OnLanguageChanged(System.EventArgs.Empty)
                Else
                    'übergeben des wert nach in die property language row
                    _LanguageRow = CType(languageRows(0), ResourceDataset.LanguageRow)
                    OnLanguageChanged(System.EventArgs.Empty)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Resolves a text in three steps: section by name, string by section ID and name, value by
    ''' string ID and active language, adding each missing row. A missing value is stored with
    ''' DefaultValue and returned, so String("Msg", "Hello", "Hi") first returns Hi, and a later
    ''' call with another default still returns Hi.
    ''' </summary>
    ReadOnly Property [String](ByVal Section As String, ByVal Name As String, Optional ByVal DefaultValue As String = "") As String

        Get
            ' Checked first so no section or string rows are added while no language is active.
            If _LanguageRow Is Nothing Then
                Throw New LanguageNotSetException
            End If

            Dim sectionFilter As System.Text.StringBuilder
            Dim sectionFilterString As String
            Dim sectionRows As System.Data.DataRow()
            Dim sectionRow As ResourceDataset.SectionRow

            sectionFilter = New System.Text.StringBuilder
            sectionFilter.Append(_Dataset.Section.NameColumn.Caption)
            sectionFilter.Append(" = '")
            sectionFilter.Append(EscapeFilterValue(Section))
            sectionFilter.Append("'")
            sectionFilterString = sectionFilter.ToString()

            sectionRows = _Dataset.Section.Select(sectionFilterString)

            sectionRow = Nothing
            If sectionRows.Length = 0 Then
                sectionRow = _Dataset.Section.NewSectionRow
                sectionRow.Name = Section
                _Dataset.Section.AddSectionRow(sectionRow)
            Else
                sectionRow = CType(sectionRows(0), ResourceDataset.SectionRow)
            End If

            Dim sectionStringFilter As StringBuilder
            Dim sectionStringFilterString As String
            Dim sectionStringRows As DataRow()
            Dim sectionStringRow As ResourceDataset.SectionStringRow
            sectionStringFilter = New System.Text.StringBuilder
            sectionStringFilter.Append(_Dataset.SectionString.SectionIDColumn.Caption)
            sectionStringFilter.Append(" = ")
            ' String names only need to be unique per section, since the section ID is part of the
            ' filter.
            sectionStringFilter.Append(sectionRow.ID.ToString)
            sectionStringFilter.Append(" AND ")
            sectionStringFilter.Append(_Dataset.SectionString.NameColumn.Caption)
            sectionStringFilter.Append(" = '")
            sectionStringFilter.Append(EscapeFilterValue(Name))
            sectionStringFilter.Append("'")
            sectionStringFilterString = sectionStringFilter.ToString()

            sectionStringRows = _Dataset.SectionString.Select(sectionStringFilterString)

            sectionStringRow = Nothing
            If sectionStringRows.Length = 0 Then
                sectionStringRow = _Dataset.SectionString.NewSectionStringRow
                sectionStringRow.SectionID = sectionRow.ID
                sectionStringRow.Name = Name
                _Dataset.SectionString.AddSectionStringRow(sectionStringRow)
            Else
                sectionStringRow = CType(sectionStringRows(0), ResourceDataset.SectionStringRow)
            End If

            Dim stringValueFilter As StringBuilder
            Dim stringValueFilterString As String
            Dim stringValueRows As DataRow()
            Dim stringValueRow As ResourceDataset.StringValueRow
            stringValueFilter = New System.Text.StringBuilder
            stringValueFilter.Append(_Dataset.StringValue.StringIDColumn.Caption)
            stringValueFilter.Append(" = ")
            stringValueFilter.Append(sectionStringRow.ID.ToString)
            stringValueFilter.Append(" AND ")
            stringValueFilter.Append(_Dataset.StringValue.LanguageIDColumn.Caption)
            stringValueFilter.Append(" = ")
            stringValueFilter.Append(_LanguageRow.ID.ToString)
            stringValueFilterString = stringValueFilter.ToString()

            stringValueRows = _Dataset.StringValue.Select(stringValueFilterString)

            stringValueRow = Nothing
            If stringValueRows.Length = 0 Then
                stringValueRow = _Dataset.StringValue.NewStringValueRow
                stringValueRow.StringID = sectionStringRow.ID
                stringValueRow.LanguageID = _LanguageRow.ID
                stringValueRow.Value = DefaultValue
                _Dataset.StringValue.AddStringValueRow(stringValueRow)
            Else
                stringValueRow = CType(stringValueRows(0), ResourceDataset.StringValueRow)
            End If
            ' A value row whose Value is null yields an empty string rather than Nothing.
            If stringValueRow.IsValueNull() Then
                Return String.Empty
            Else
                Return stringValueRow.Value
            End If
        End Get

    End Property

    ''' <summary>
    ''' Only stored and returned here; setting it does not change the active Language.
    ''' </summary>
    Property DefaultLanguage() As String Implements SolbeLia.ResourceManager.ILocalizableStringResource.DefaultLanguage
        Get
            Return _defaultLanguage
        End Get
        Set(ByVal value As String)
            _defaultLanguage = value
        End Set
    End Property

#End Region

#Region "extra methods END NOT EXPOSSED TO ILocalizableStringResource"

    ReadOnly Property StringAsByteArray(ByVal Section As String, ByVal Name As String, Optional ByVal DefaultValue As String = "") As Byte()
        Get
            Dim result As Byte() = Nothing
            Dim TempValue As String = Me.[String](Section, Name, DefaultValue)

            For Each TempChar As Char In TempValue.ToCharArray()
            Next

            Return result

        End Get
    End Property
#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Guards against disposing the dataset twice when Dispose is called repeatedly.
    ''' </summary>
    Private disposedValue As Boolean = False        ' Redundante Aufrufe ermitteln

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If

            'CLOSE AND Dispose Dataset Instance
            _Dataset.Dispose()
            ' After this the instance holds no dataset, so it must not be used again.
            _Dataset = Nothing

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#End Region

End Class
