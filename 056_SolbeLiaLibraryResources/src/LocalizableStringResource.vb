' Keeps localized text in a typed DataSet that is read from and written to one XML file, and hands
' out text for the active language. Load replaces the in-memory content and remembers the path.
' Save merges the pending changes onto the file's current content. Language selects a language
' row, or creates one, and must be set before TranslateForm or String, which throw otherwise.
' Those lookups find each form, control, section, string and text row, or create it when it is
' missing, seeding new text from the current UI text or a supplied default. Reading text can
' therefore add pending changes that a later Save writes out, and a Load clears the active
' language so it must be set again.
Imports System.IO
Imports System.Text
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Diagnostics
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports SolbeLia.Library.Common
Imports System.Reflection
''' -----------------------------------------------------------------------------
''' Begin Class:        LocalizableStringResource
''' 
''' <summary>
''' A resource manager
''' </summary>
''' -----------------------------------------------------------------------------
<ClassInterface(ClassInterfaceType.None), ComSourceInterfaces(GetType(ILocalizableStringResourceEvents))>
Public Class LocalizableStringResource
    Implements ILocalizableStringResource, IDisposable

#Region " Private Members "
    ''' <summary>
    ''' Holds every table the class reads and writes. Load replaces its content in place rather than
    ''' the object, and Dispose sets it to Nothing; after that, no member that touches it can be
    ''' used.
    ''' </summary>
    Private _Dataset As ResourceDataset
    ''' <summary>
    ''' The row of the active language in _Dataset, or Nothing until Language is set. Load resets it
    ''' because the row it points to is cleared along with the old data.
    ''' </summary>
    Private _LanguageRow As ResourceDataset.LanguageRow
    Private ReadOnly _TraceOutput As System.Diagnostics.TextWriterTraceListener
    Private ReadOnly _DebugStream As FileStream
    Private _TraceSwitch As System.Diagnostics.TraceSwitch
    ''' <summary>
    ''' Path used by Save. It stays empty until Load or SaveAs sets it, so Save throws
    ''' ApplicationException on a fresh instance.
    ''' </summary>
    Private _FileName As String
#End Region

#Region " Public Events "
    ''' <summary>
    ''' Handlers get no arguments, so they read Language to learn the new value.
    ''' </summary>
    Public Delegate Sub LanguageChangedHandler()

    Public Event LanguageChanged As LanguageChangedHandler
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Starts with an empty dataset and no file or language. A caller loads a file, then sets
    ''' Language, before asking for any text.
    ''' </summary>
    Public Sub New()

        OpenTraceOutput()
        _Dataset = New ResourceDataset
    End Sub
    Private Sub OpenTraceOutput()
        _TraceSwitch = New System.Diagnostics.TraceSwitch("DefaultSwitch", "Entire Application")

        ''                                                                      Done.
    End Sub
    Private Sub CloseTraceOutput()

    End Sub

    ''' -------------------------------------------------------------------------
    ''' Begin Sub:          Load
    ''' 
    ''' <summary>
    ''' Loads the resource file if it exists
    ''' </summary>
    ''' <param name="FileName">The resource file</param>
    ''' ----------------------------------------------------------------------------
    Public Sub Load(ByVal FileName As String) Implements ILocalizableStringResource.Load
        ' Writes the type name and the method name run together with no separator, for example
        ' "LocalizableStringResourceLoad".
        System.Diagnostics.Trace.TraceInformation(Me.GetType().Name + System.Reflection.MethodBase.GetCurrentMethod().Name)
        ''                                                                      Have a DataSet
        Dim ds As ResourceDataset

        ''                                                                      Load the file if it's there
        If File.Exists(FileName) Then
            ' The file is read into a separate dataset first, so if ReadXml fails, the current
            ' data and language stay as they were. When the file does not exist, nothing in this
            ' block runs: the current rows and language are kept, only the path changes, and the
            ' next Save creates that file from all rows held.
            Try
                ''                                                              Read the data
                ds = New ResourceDataset()
                ds.ReadXml(FileName)

                ''                                                              Set the language to nothing
                _LanguageRow = Nothing

                ''                                                              Clear the current dataset
                _Dataset.Clear()

                ''                                                              Merge the new content into the dataset
                _Dataset.Merge(ds)

                ''                                                              reset the changed flag
                _Dataset.AcceptChanges()

                ' Reached only on success. By now the merged rows are marked unchanged, so
                ' HasChanges is false and a later Save merges only edits made after this load.
                ds.Dispose()
            Catch ex As Exception
                StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, ex)
                ' The exception is logged and then rethrown, and _FileName is left at its old
                ' value.
                Throw ex
            End Try
        End If

        ''                                                                      Have a file now
        _FileName = FileName

        ''                                                                      Done.
    End Sub

    ''' -------------------------------------------------------------------------
    ''' Begin Sub:          Save
    ''' 
    ''' <summary>
    ''' Saves changes with merge
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Sub Save() Implements ILocalizableStringResource.Save
        System.Diagnostics.Trace.TraceInformation(Me.GetType().Name + System.Reflection.MethodBase.GetCurrentMethod().Name)
        ''                                                                      Check for a valid File Name
        If String.IsNullOrEmpty(_FileName) Then Throw New ApplicationException()

        ' Only the rows changed since the last load or save are merged onto a fresh read of the
        ' file, so rows already in the file but not held in memory are kept. A new file gets all
        ' rows held.
        Try
            ''                                                                  Get a copy of the current changes
            Dim dsChangeSet As DataSet = _Dataset.GetChanges()

            ''                                                                  Get a new dataset reference
            Dim ds As DataSet = New ResourceDataset()
            ' If the file exists, its content is the base and only pending changes are merged onto
            ' it. If it does not exist, the whole in-memory dataset is merged into an empty one,
            ' so every row is written. When the file exists and nothing has changed, GetChanges
            ' returns Nothing and the file is rewritten from its own content.
            If File.Exists(_FileName) Then ds.ReadXml(_FileName) Else dsChangeSet = _Dataset

            ''                                                                  Merge the change set into the dataset
            Try
                ' A failed merge is logged and rethrown, so nothing is written and the in-memory
                ' changes stay pending.
                If dsChangeSet IsNot Nothing Then ds.Merge(dsChangeSet)
            Catch ex As Exception
                StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, ex)
                ' A plain Throw keeps the stack trace. The outer handler then logs the same
                ' exception a second time before rethrowing it.
                Throw
            End Try

            ''                                                                  Write the XML file back to disk
            ds.WriteXml(_FileName)

            ''                                                                  reset the changed flag
            _Dataset.AcceptChanges()
        Catch ex As Exception
            StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, ex)
            ' Any failure while reading, merging or writing skips AcceptChanges, so HasChanges
            ' stays true and a retry merges the same changes again.
            Throw ex
        End Try

    End Sub

    ''' -------------------------------------------------------------------------
    ''' Begin Sub:          SaveAs
    ''' 
    ''' <summary>
    ''' Save the document to a specified file
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Sub SaveAs(ByVal FileName As String) Implements ILocalizableStringResource.SaveAs
        System.Diagnostics.Trace.TraceInformation(Me.GetType().Name + System.Reflection.MethodBase.GetCurrentMethod().Name)
        ' The new path is kept even if Save then throws.
        _FileName = FileName

        ' Goes through Save's merge. If FileName already exists, only pending changes are merged
        ' onto its content instead of replacing it; with no pending changes, the target file keeps
        ' just its own rows.
        Save()

    End Sub

    ''' <summary>
    ''' Each form, each control, and each per-language caption or tooltip is found with a
    ''' DataTable.Select filter, or added when absent. A new text row takes the form's or control's
    ''' current text, so the first run in a language records the untranslated UI, and later runs
    ''' copy the stored text back onto it. A stored null leaves the UI text unchanged.
    ''' </summary>
    Public Sub TranslateForm(ByVal Form As IForm) Implements ILocalizableStringResource.TranslateForm
        System.Diagnostics.Trace.TraceInformation(Me.GetType().Name + System.Reflection.MethodBase.GetCurrentMethod().Name)
        ''                                                                      Language must be set
        If _LanguageRow Is Nothing Then Throw New LanguageNotSetException()

        ''                                                                      Form must be given
        If Form Is Nothing Then Throw New ArgumentException()

        ''                                                                      See if the form record has been added
        Dim sqlClause As StringBuilder = New StringBuilder()
        ' The filter uses the column caption as the column name. This works while the caption
        ' equals the column name, which is the DataColumn default.
        sqlClause.Append(_Dataset.Form.NameColumn.Caption)
        sqlClause.Append(" = '")
        ' Single quotes are doubled for the filter syntax, so Main'Form becomes 'Main''Form'. A
        ' null name is filtered as an empty string.
        sqlClause.Append(If(Form.Name, String.Empty).Replace("'", "''"))
        sqlClause.Append("'")
        Dim criteria As String = sqlClause.ToString()
        Dim rows As DataRow() = _Dataset.Form.Select(criteria)
        Dim formRow As ResourceDataset.FormRow
        If rows.Length = 0 Then
            formRow = _Dataset.Form.NewFormRow()
            formRow.Name = Form.Name
            _Dataset.Form.AddFormRow(formRow)
        Else
            ' If several rows match, only the first one is used.
            formRow = DirectCast(rows(0), ResourceDataset.FormRow)
        End If

        ''                                                                      Set the form caption
        Dim sqlClause1 As StringBuilder = New StringBuilder()
        sqlClause1.Append(_Dataset.FormCaption.FormIDColumn.Caption)
        sqlClause1.Append(" = ")
        ' IDs are compared as numbers, so they are appended without quotes.
        sqlClause1.Append(formRow.ID.ToString())
        sqlClause1.Append(" AND ")
        sqlClause1.Append(_Dataset.FormCaption.LanguageIDColumn.Caption)
        sqlClause1.Append(" = ")
        sqlClause1.Append(_LanguageRow.ID)
        Dim criteria1 As String = sqlClause1.ToString()
        rows = _Dataset.FormCaption.Select(criteria1)
        Dim formCaptionRow As ResourceDataset.FormCaptionRow
        If rows.Length = 0 Then
            formCaptionRow = _Dataset.FormCaption.NewFormCaptionRow()
            formCaptionRow.FormID = formRow.ID
            formCaptionRow.LanguageID = _LanguageRow.ID
            formCaptionRow.Value = Form.Caption
            _Dataset.FormCaption.AddFormCaptionRow(formCaptionRow)
        Else
            formCaptionRow = DirectCast(rows(0), ResourceDataset.FormCaptionRow)
        End If
        ' The stored value is applied even when it was just seeded from Form.Caption; in that case
        ' the caption is set to the text it already had.
        If Not formCaptionRow.IsValueNull() Then
            Form.Caption = formCaptionRow.Value
        End If

        ''                                                                      Loop through the form's controls
        For Each c As IControl In Form.Controls
            ' Controls are matched by name within this form only, so the same control name on two
            ' forms gets two separate rows.
            Dim sqlClause2 As StringBuilder = New StringBuilder()
            sqlClause2.Append(_Dataset.FormControl.NameColumn.Caption)
            sqlClause2.Append(" = '")
            sqlClause2.Append(If(c.Name, String.Empty).Replace("'", "''"))
            sqlClause2.Append("'")
            sqlClause2.Append(" AND ")
            sqlClause2.Append(_Dataset.FormControl.FormIDColumn.Caption)
            sqlClause2.Append(" = ")
            sqlClause2.Append(formRow.ID.ToString())
            Dim criteria2 As String = sqlClause2.ToString()
            rows = _Dataset.FormControl.Select(criteria2)
            Dim formControlRow As ResourceDataset.FormControlRow
            If rows.Length = 0 Then
                formControlRow = _Dataset.FormControl.NewFormControlRow()
                formControlRow.FormID = formRow.ID
                formControlRow.Name = c.Name
                _Dataset.FormControl.AddFormControlRow(formControlRow)
            Else
                formControlRow = DirectCast(rows(0), ResourceDataset.FormControlRow)
            End If

            ''                                                                  Set the control caption
            Dim sqlClause3 As StringBuilder = New StringBuilder()
            sqlClause3.Append(_Dataset.ControlCaption.ControlIDColumn.Caption)
            sqlClause3.Append(" = ")
            sqlClause3.Append(formControlRow.ID.ToString())
            sqlClause3.Append(" AND ")
            sqlClause3.Append(_Dataset.ControlCaption.LanguageIDColumn.ToString())
            sqlClause3.Append(" = ")
            sqlClause3.Append(_LanguageRow.ID)
            Dim criteria3 As String = sqlClause3.ToString()
            rows = _Dataset.ControlCaption.Select(criteria3)
            Dim controlCaptionRow As ResourceDataset.ControlCaptionRow
            ' As with the form caption, a missing caption row for this language is seeded from the
            ' control's current Caption.
            If rows.Length = 0 Then
                controlCaptionRow = _Dataset.ControlCaption.NewControlCaptionRow()
                controlCaptionRow.ControlID = formControlRow.ID
                controlCaptionRow.LanguageID = _LanguageRow.ID
                controlCaptionRow.Value = c.Caption
                _Dataset.ControlCaption.AddControlCaptionRow(controlCaptionRow)
            Else
                controlCaptionRow = DirectCast(rows(0), ResourceDataset.ControlCaptionRow)
            End If
            If Not controlCaptionRow.IsValueNull() Then
                c.Caption = controlCaptionRow.Value
            End If

            ''                                                                  Set the tooltip
            Dim sqlClause4 As StringBuilder = New StringBuilder()
            sqlClause4.Append(_Dataset.ControlTooltip.ControlIDColumn.Caption)
            sqlClause4.Append(" = ")
            sqlClause4.Append(formControlRow.ID.ToString())
            sqlClause4.Append(" AND ")
            sqlClause4.Append(_Dataset.ControlTooltip.LanguageIDColumn.ToString())
            sqlClause4.Append(" = ")
            sqlClause4.Append(_LanguageRow.ID)
            Dim criteria4 As String = sqlClause4.ToString()
            rows = _Dataset.ControlTooltip.Select(criteria4)
            Dim controlTooltipRow As ResourceDataset.ControlTooltipRow
            ' A missing tooltip row is seeded from the control's current Tooltip, so an empty
            ' tooltip is stored as the starting text for this language.
            If rows.Length = 0 Then
                controlTooltipRow = _Dataset.ControlTooltip.NewControlTooltipRow()
                controlTooltipRow.ControlID = formControlRow.ID
                controlTooltipRow.LanguageID = _LanguageRow.ID
                controlTooltipRow.Value = c.Tooltip
                _Dataset.ControlTooltip.AddControlTooltipRow(controlTooltipRow)
            Else
                controlTooltipRow = DirectCast(rows(0), ResourceDataset.ControlTooltipRow)
            End If
            If Not controlTooltipRow.IsValueNull() Then
                c.Tooltip = controlTooltipRow.Value
            End If

        Next


        ''                                                                      Done.
    End Sub

#End Region

#Region " Public Properties "

    ''' -------------------------------------------------------------------------
    ''' Begin property:     FileName 
    ''' 
    ''' <summary>
    ''' The current resource file
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public ReadOnly Property FileName() As String
        Get
            ''                                                                  Bail
            Return _FileName
        End Get
    End Property

    ''' -------------------------------------------------------------------------
    ''' Begin property:     Languages 
    ''' 
    ''' <summary>
    ''' The names of all languages in the resource
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    ReadOnly Property Languages() As String() Implements ILocalizableStringResource.Languages
        Get
            ' Names come back in table order, and the result is an empty array when no language
            ' exists.
            Dim languageList As List(Of String) = New List(Of String)
            For Each lang As ResourceDataset.LanguageRow In _Dataset.Language
                languageList.Add(lang.Name)
            Next
            Return languageList.ToArray()
        End Get
    End Property

    ReadOnly Property HasChanges() As Boolean Implements ILocalizableStringResource.HasChanges
        Get
            ' Rows added by the lookups in Language, String and TranslateForm count as changes.
            ' This turns true after merely reading text for a new language, section, string, form
            ' or control.
            Return _Dataset.HasChanges
        End Get
    End Property

    ''' -------------------------------------------------------------------------
    ''' Begin Property:     Language 
    ''' 
    ''' <summary>
    ''' The active language
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Overridable Property Language() As String Implements ILocalizableStringResource.Language
        Get
            ' Returns an empty string, not Nothing, when no language is active, including right
            ' after Load.
            If _LanguageRow Is Nothing Then
                Return String.Empty
            Else
                Return _LanguageRow.Name
            End If
        End Get
        Set(ByVal Value As String)

            ''                                                                  See if the row has been set yet
            If _LanguageRow Is Nothing OrElse Not _LanguageRow.Name.Equals(Value) Then
                ''                                                              Look for the language row
                Dim sqlClause As StringBuilder = New StringBuilder()
                ' Reached only when no language is active or the name differs from the active one.
                ' Setting the same name again does nothing and raises no event.
                sqlClause.Append(_Dataset.Language.NameColumn.Caption)
                sqlClause.Append(" = '")
                sqlClause.Append(If(Value, String.Empty).Replace("'", "''"))
                sqlClause.Append("'")
                Dim criteria As String = sqlClause.ToString()
                Dim rows As DataRow() = _Dataset.Language.Select(criteria)

                ''                                                              If there is no row, add one.
                If rows.Length = 0 Then
                    ' An unknown name creates a new language row, so setting Language to a name
                    ' not in the file adds that language and makes HasChanges true.
                    _LanguageRow = _Dataset.Language.NewLanguageRow()
                    _LanguageRow.Name = Value
                    _Dataset.Language.AddLanguageRow(_LanguageRow)

                    ''                                                          If there is a row use it.
                Else
                    _LanguageRow = DirectCast(rows(0), ResourceDataset.LanguageRow)
                End If

                ''                                                              Done.
                OnLanguageChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Called only by the Language setter, after _LanguageRow already points at the new row, so
    ''' handlers see the new Language. The argument e is not passed on.
    ''' </summary>
    Protected Overridable Sub OnLanguageChanged(ByVal e As EventArgs)
        RaiseEvent LanguageChanged()
    End Sub


    ''' -------------------------------------------------------------------------
    ''' Begin Property:         String
    ''' 
    ''' <summary>
    ''' Returns the string of a section in the active language
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public ReadOnly Property [String](ByVal Section As String, ByVal Name As String, Optional ByVal DefaultValue As String = "") As String
        Get
            ' The lookup runs in three find-or-create steps: the section by name, then the string
            ' by section ID and name, then the value by string ID and language ID.
            If (_LanguageRow Is Nothing) Then
                Throw New LanguageNotSetException()
            End If

            Dim SectionSQL As StringBuilder = New StringBuilder()
            SectionSQL.Append("Name")
            SectionSQL.Append(" = '")
            SectionSQL.Append(If(Section, String.Empty).Replace("'", "''"))
            SectionSQL.Append("'")
            Dim sectionCriteria As String = SectionSQL.ToString()
            Dim rows As DataRow() = _Dataset.Section.Select(sectionCriteria)
            Dim sectionRow As ResourceDataset.SectionRow
            If (rows.Length = 0) Then
                sectionRow = _Dataset.Section.NewSectionRow()
                sectionRow.Name = Section
                _Dataset.Section.AddSectionRow(sectionRow)
            Else
                sectionRow = DirectCast(rows(0), ResourceDataset.SectionRow)
            End If

            Dim StringSQL As StringBuilder = New StringBuilder()
            StringSQL.Append(_Dataset.SectionString.SectionIDColumn.Caption)
            StringSQL.Append(" = ")
            StringSQL.Append(sectionRow.ID.ToString())
            StringSQL.Append(" AND ")
            StringSQL.Append(_Dataset.SectionString.NameColumn.Caption)
            StringSQL.Append(" = '")
            StringSQL.Append(If(Name, String.Empty).Replace("'", "''"))
            StringSQL.Append("'")
            Dim sectionStringCriteria As String = StringSQL.ToString()
            rows = _Dataset.SectionString.Select(sectionStringCriteria)
            Dim stringRow As ResourceDataset.SectionStringRow
            If (rows.Length = 0) Then
                stringRow = _Dataset.SectionString.NewSectionStringRow()
                stringRow.SectionID = sectionRow.ID
                stringRow.Name = Name
                _Dataset.SectionString.AddSectionStringRow(stringRow)
            Else
                stringRow = DirectCast(rows(0), ResourceDataset.SectionStringRow)
            End If

            Dim stringVal As StringBuilder = New StringBuilder()
            stringVal.Append(_Dataset.StringValue.StringIDColumn.Caption)
            stringVal.Append(" = ")
            stringVal.Append(stringRow.ID.ToString())
            stringVal.Append(" AND ")
            stringVal.Append(_Dataset.StringValue.LanguageIDColumn.Caption)
            stringVal.Append(" = ")
            stringVal.Append(_LanguageRow.ID.ToString())
            Dim stringValCriteria As String = stringVal.ToString()
            rows = _Dataset.StringValue.Select(stringValCriteria)
            Dim stringValueRow As ResourceDataset.StringValueRow
            ' DefaultValue is stored only when the value row is created. For example,
            ' String("Main", "Title", "Hello") in a new language adds the row and returns "Hello";
            ' a later call with default "Hi" still returns "Hello".
            If (rows.Length = 0) Then
                stringValueRow = _Dataset.StringValue.NewStringValueRow()
                stringValueRow.StringID = stringRow.ID
                stringValueRow.LanguageID = _LanguageRow.ID
                stringValueRow.Value = DefaultValue
                _Dataset.StringValue.AddStringValueRow(stringValueRow)
            Else
                stringValueRow = DirectCast(rows(0), ResourceDataset.StringValueRow)
            End If
            ' A stored null value comes back as an empty string, not as DefaultValue.
            If (stringValueRow.IsValueNull()) Then
                Return String.Empty
            Else
                Return stringValueRow.Value
            End If
        End Get
    End Property

    ''' <summary>
    ''' Initialized from application settings before the constructor body runs. Nothing in this
    ''' class reads it; it is only exposed through the interface.
    ''' </summary>
    Private _defaultLanguage As String = My.Settings.DefaultLanguage
    Public Property DefaultLanguage As String Implements ILocalizableStringResource.DefaultLanguage
        Get
            Return _defaultLanguage
        End Get
        Set(ByVal value As String)
            _defaultLanguage = value
        End Set
    End Property

    ''' -------------------------------------------------------------------------
    ''' Begin Property:         StringAsByteArray
    ''' ----------------------------------------------------------------------------
    Public ReadOnly Property StringAsByteArray(ByVal Section As String, ByVal Name As String, Optional ByVal DefaultValue As String = "") As Byte()
        Get
            'Call String with default values
            Dim byteArr As Byte() = Nothing
            ' Runs the full String lookup. It throws LanguageNotSetException when no language is
            ' set, and it can add rows just as String does.
            Dim str As String = Me.String(Section, Name, DefaultValue)

            For Each c As Char In str.ToCharArray()
            Next

            Return byteArr
        End Get
    End Property
#End Region

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' On a repeated call, the dataset is not touched again. The disposing flag is not checked,
        ' so the same cleanup runs either way.
        If Not Me.disposedValue Then
            _Dataset.Dispose()
            _Dataset = Nothing
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
''' -----------------------------------------------------------------------------
''' End Class:          LocalizableStringResource
''' ----------------------------------------------------------------------------- 
