' Collects answers to a set of text prompts in a form built at run time. ParsePopUpPrompt turns
' "<prompt:...>" tags into PopUpPrompt objects, and the form lays out a label and text box for
' each one. Autocomplete for the boxes comes from suggestions that LoadLookups reads from an XML
' file under configDirPath, so LoadLookups must run before LookupValue can match anything. When a
' box loses focus, and again on submit, typed text that equals one of a suggestion's lookups is
' replaced by that suggestion's KeyValue. Submit then checks the answers, stores the non-empty
' ones in Results and hides the form.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Public Class frmPromptDisplay

    ''' <summary>
    ''' Stays Nothing until a submit passes every check.
    ''' </summary>
    Private _Results As List(Of String)
    Public Property Results As List(Of String)
        Get
            Return _Results
        End Get
        Set(value As List(Of String))
            _Results = value
        End Set
    End Property

    Public Class PopUpPrompt

        ''' <summary>
        ''' One KeyValue plus the alternative strings that LookupValue maps onto it.
        ''' </summary>
        Public Class AutoFillSuggestion
            Public Property KeyValue As String
            Public Property lookups As List(Of String)

            Public Sub New()
                lookups = New List(Of String)
            End Sub

        End Class

        ''' <summary>
        ''' Shared by every form instance. LoadLookups replaces it, and LookupValue reads it.
        ''' </summary>
        Private Shared loadedSuggestions As List(Of AutoFillSuggestion)
        ''' <summary>
        ''' Rebuilt on each successful LoadLookups and handed to every prompt text box as its
        ''' autocomplete source.
        ''' </summary>
        Public Shared CompletelookupList As AutoCompleteStringCollection

        ''' <summary>
        ''' Overwrites the same file that ReadSuggestionsFromFile reads, so the two calls round-trip
        ''' the list.
        ''' </summary>
        Private Shared Sub WriteSuggestionsToFile(ByVal Suggestions As List(Of AutoFillSuggestion))

            'Pass the file path and file name to the StreamWriter constructor.
            Dim File As String = configDirPath & "PromptAutoSuggests.xml"

            'build the XmlSerializer
            Dim mySerializer As New XmlSerializer(Suggestions.GetType())

            ' To write to a file, create a StreamWriter object.
            Dim myWriter As New StreamWriter(File)

            ' Serialize the Suggestions.
            mySerializer.Serialize(myWriter, Suggestions)

            'Close the file.
            myWriter.Close()

        End Sub

        Private Shared Function ReadSuggestionsFromFile() As List(Of AutoFillSuggestion)
            'Pass the file path and file name to the StreamReader constructor.
            Dim File As String = configDirPath & "PromptAutoSuggests.xml"

            ' This empty list only supplies the type for the serializer and is replaced by the
            ' deserialized result.
            Dim Suggestions As List(Of AutoFillSuggestion) = New List(Of AutoFillSuggestion)

            'build the XmlSerializer
            Dim mySerializer As New XmlSerializer(Suggestions.GetType)

            ' To read the file, create a StreamReader object. Using closes it on an error too.
            Using myReader As New StreamReader(File)

                ' With DTDs prohibited, a document containing one raises an error instead of being
                ' processed. With no resolver, no external resources are fetched.
                Dim readerSettings As New XmlReaderSettings()
                readerSettings.DtdProcessing = DtdProcessing.Prohibit
                readerSettings.XmlResolver = Nothing

                ' Deserialize the Suggestions.
                Suggestions = mySerializer.Deserialize(XmlReader.Create(myReader, readerSettings))

                'Close the file.
                myReader.Close()
            End Using

            Return Suggestions

        End Function

        ''' <summary>
        ''' Returns False if the file is missing or fails to deserialize. In that case both shared
        ''' fields keep their earlier values, which may be Nothing.
        ''' </summary>
        Public Shared Function LoadLookups() As Boolean

            Try

                loadedSuggestions = ReadSuggestionsFromFile()

                CompletelookupList = New AutoCompleteStringCollection()
                ' Only lookups are added, so a KeyValue shows up in autocomplete only if it is
                ' also listed among its own lookups.
                For Each a As AutoFillSuggestion In loadedSuggestions
                    CompletelookupList.AddRange(a.lookups.ToArray)
                Next

                Return True

            Catch ex As Exception
                WriteLog("PopUpPrompt.LoadLookups(): " & ex.Message, POSLoggerSeverity.Error)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Each prompt's text box and label names are built from this ID, and that is how
        ''' cmdSubmit_Click finds them again.
        ''' </summary>
        Public Property ID As Guid
        Public Property Response As String
        Public Property PromptText As String
        Public Property PromptResponseRequired As Boolean
        Public Property AutoFill As List(Of AutoFillSuggestion)

        ''' <summary>
        ''' Matches case-insensitively against every lookup, and the first suggestion containing the
        ''' text wins. Unmatched text comes back as typed when OnlyReturnValidValues is False and as
        ''' empty otherwise. Any exception, such as the suggestions never loaded, also returns empty.
        ''' </summary>
        Public Shared Function LookupValue(ByVal ItemToLookup As String, ByVal OnlyReturnValidValues As Boolean) As String

            Try
                Dim KeyValue As String = String.Empty

                ' The whole lowered string is compared for equality, not as a substring. A Nothing
                ' argument throws here and ends up returning empty.
                Dim compareItem As String = ItemToLookup.ToLower

                For Each a As PopUpPrompt.AutoFillSuggestion In loadedSuggestions
                    For Each s As String In a.lookups
                        If s.ToLower = compareItem Then
                            KeyValue = a.KeyValue
                            Exit For
                        End If
                    Next
                    ' The inner Exit For leaves only the lookups loop, and this line stops the
                    ' outer one. A match whose KeyValue is empty does not stop the search, so
                    ' later suggestions are still tried.
                    If KeyValue <> String.Empty Then Exit For
                Next

                ' For example, "xyz" with no match returns "xyz" when OnlyReturnValidValues is
                ' False and "" when it is True.
                If KeyValue = String.Empty And Not OnlyReturnValidValues Then
                    Return ItemToLookup
                Else
                    Return KeyValue
                End If

            Catch ex As Exception
                WriteLog("PopUpPrompt.LookupValue(): " & ex.Message, POSLoggerSeverity.Error)
                Return String.Empty
            End Try


        End Function

        ''' <summary>
        ''' Accepts tags of the form "&lt;prompt:Text&gt;" or "&lt;prompt:Text:required&gt;". If any
        ''' tag lacks a closing "&gt;", Substring throws, and the whole result comes back as an
        ''' empty list.
        ''' </summary>
        Public Shared Function ParsePopUpPrompt(ByVal text As String) As List(Of PopUpPrompt)
            Try
                Dim Prompts As List(Of PopUpPrompt) = New List(Of PopUpPrompt)

                ' Positions found in this lowered copy are used on text, so "<PROMPT:" also
                ' matches while the prompt text keeps its casing.
                Dim searchStr As String = text.ToLower

                ' IndexOf returns -1 when no tag is found, which makes ctr 7, so 7 means "no more
                ' tags". For "<prompt:Qty>", the tag is at 0, so ctr is 8, the first character of
                ' "Qty".
                Dim ctr As Integer = searchStr.IndexOf("<prompt:", 0) + 8
                While ctr <> 7

                    Dim PopUpPrompt As PopUpPrompt = New PopUpPrompt

                    Dim ColonPosition As Integer = searchStr.IndexOf(":", ctr)
                    Dim EndPosition As Integer = searchStr.IndexOf(">", ctr)
                    ' A colon past this tag's ">" belongs to a later tag.
                    If ColonPosition > EndPosition Then ColonPosition = -1

                    'override Required flag if the entry contains REQUIRED substring
                    If ColonPosition > -1 AndAlso searchStr.Substring(ctr, EndPosition - ctr).Contains("required") Then
                        PopUpPrompt.PromptResponseRequired = True
                    End If

                    If PopUpPrompt.PromptResponseRequired Then
                        ' For "<prompt:Qty:required>": ctr is 8, the colon is at 11 and the prompt
                        ' text is "Qty".
                        PopUpPrompt.PromptText = text.Substring(ctr, ColonPosition - ctr)
                    Else
                        PopUpPrompt.PromptText = text.Substring(ctr, EndPosition - ctr)
                        ' A trailing colon is dropped, so "<prompt:Qty:>" also gives "Qty".
                        If PopUpPrompt.PromptText.EndsWith(":") Then PopUpPrompt.PromptText = PopUpPrompt.PromptText.Substring(0, PopUpPrompt.PromptText.Length - 1)
                    End If

                    'check for null value
                    If PopUpPrompt.PromptText <> String.Empty Then Prompts.Add(PopUpPrompt)

                    ' The search restarts at ctr, past the previous opener, so each tag is read
                    ' once.
                    ctr = searchStr.IndexOf("<prompt:", ctr) + 8
                End While

                Return Prompts

            Catch ex As Exception
                WriteLog("PopUpPrompt.ParsePopUpPrompt(): " & ex.Message, POSLoggerSeverity.Error)
                Return New List(Of PopUpPrompt)
            End Try

        End Function

        ''' <summary>
        ''' Response stays Nothing here, while the two-argument constructor sets it to empty.
        ''' </summary>
        Public Sub New()
            Me.ID = Guid.NewGuid
        End Sub

        Public Sub New(ByVal Text As String, ByVal Required As Boolean)
            Me.ID = Guid.NewGuid
            Me.PromptText = Text
            Me.PromptResponseRequired = Required
            Me.Response = String.Empty
        End Sub

    End Class

    Private Prompts As List(Of PopUpPrompt)
    Private RequirePresetValues As Boolean

    Public Sub New(ByVal instPrompts As List(Of PopUpPrompt), ByVal instRequirePresetValues As Boolean, ByVal WindowCaption As String)
        InitializeComponent()
        Prompts = instPrompts
        RequirePresetValues = instRequirePresetValues
        ' Reading Handle forces the window handle to be created before the form is shown.
        PromptDisplayHandle = Me.Handle
        Me.Text = WindowCaption
    End Sub

    Private Sub frmPromptDisplay_Activated(sender As Object, e As System.EventArgs) Handles MyBase.Activated

    End Sub

    Private Sub frmPromptDisplay_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Try
            ' The file is reloaded on every Load. The result is ignored, so after a failure the
            ' boxes get whatever CompletelookupList already held.
            PopUpPrompt.LoadLookups()

            PromptDisplayHandle = Me.Handle

            Dim ctr As Integer = 0
            Dim LastY As Integer
            Dim LastX As Integer
            Dim txt1st As TextBox = Nothing

            For Each p As PopUpPrompt In Prompts
                ctr += 1

                ' Rows stack downward. Each label sits under the previous label, and its text box
                ' sits to the label's right.
                Dim lblPrompt As New Label
                With lblPrompt
                    .Name = "lblPrompt" & p.ID.ToString
                    .Height = 26
                    .Width = 200
                    .BorderStyle = BorderStyle.None
                    If p.PromptResponseRequired Then .ForeColor = Color.Maroon
                    .Text = p.PromptText
                    .TextAlign = ContentAlignment.TopCenter
                    .AutoSize = True
                    ' Text boxes get odd tab indexes and labels get even ones. Row 1 gives the box
                    ' 1 (overridden to 0 below) and the label 2; row 2 gives the box 3 and the
                    ' label 4.
                    .TabIndex = ctr * 2
                    .Font = New Font("Microsoft Sans Serif", 14, FontStyle.Bold)
                    If ctr = 1 Then
                        .Location = New Point(10, 10)
                    Else
                        ' For example, if the previous label's bottom is 36, this label starts at
                        ' Y 51.
                        .Location = New Point(10, LastY + 15)
                    End If
                    LastY = .Bottom
                    LastX = .Right
                End With

                Me.Controls.Add(lblPrompt)

                Dim txtPrompt As New TextBox
                With txtPrompt
                    .Name = "txtPrompt" & p.ID.ToString
                    AddHandler .Leave, AddressOf OntxtLeave
                    .Height = 26
                    .Width = 200
                    .TabIndex = ctr * 2 - 1
                    .Font = New Font("Microsoft Sans Serif", 14, FontStyle.Bold)
                    If ctr = 1 Then
                        ' X follows this row's own AutoSize label width, so text boxes in
                        ' different rows need not line up.
                        .Location = New Point(LastX + 15, 10)
                    Else
                        .Location = New Point(LastX + 15, lblPrompt.Location.Y)
                    End If
                    If txt1st Is Nothing Then
                        txt1st = txtPrompt
                        txtPrompt.TabIndex = 0
                    End If
                    .AutoCompleteMode = AutoCompleteMode.Append
                    .AutoCompleteSource = AutoCompleteSource.CustomSource
                    .AutoCompleteCustomSource = PopUpPrompt.CompletelookupList
                End With

                Me.Controls.Add(txtPrompt)

            Next

            ' The form height is the last label's bottom plus 95 pixels.
            Me.Height = LastY + 95

        Catch ex As Exception
            WriteLog("PopUpPrompt.Load(): " & ex.Message, POSLoggerSeverity.Error)
        End Try

    End Sub

    Private Sub OntxtLeave(sender As Object, e As System.EventArgs)
        ' The late-bound Text access works for any sender that has a Text property. Unmatched text
        ' is written back unchanged.
        Dim StrOut As String = PopUpPrompt.LookupValue(sender.text, OnlyReturnValidValues:=False)
        sender.text = StrOut
    End Sub

    Private Sub cmdSubmit_Click(sender As System.Object, e As System.EventArgs) Handles cmdSubmit.Click

        Try

            Dim StrResp As List(Of String) = New List(Of String)

            For Each ctl In Me.Controls
                ' Every text box is mapped again before reading, so responses hold KeyValues
                ' wherever a lookup matched.
                If ctl.GetType Is GetType(TextBox) Then ctl.Text = PopUpPrompt.LookupValue(ctl.Text, OnlyReturnValidValues:=False)
            Next

            For Each p As PopUpPrompt In Prompts
                ' Trim means a whitespace-only answer counts as empty for the required check.
                p.Response = Trim(Me.Controls("txtPrompt" & p.ID.ToString).Text)

                If p.PromptResponseRequired AndAlso p.Response = String.Empty Then
                    MsgBox("Response Required", MsgBoxStyle.OkOnly, Me.Text)
                    Me.Controls("txtPrompt" & p.ID.ToString).Focus()
                    Exit Sub
                End If

                ' The boxes already hold KeyValues, so a response passes only if LookupValue maps
                ' it to itself. That requires the exact KeyValue to appear among that suggestion's
                ' own lookups. A blank optional answer passes because "" compares equal to "".
                If RequirePresetValues Then
                    Dim ivalue As String = PopUpPrompt.LookupValue(p.Response, OnlyReturnValidValues:=True)
                    If p.Response = ivalue Then
                        'ok
                    Else
                        MsgBox("Valid Response Required", MsgBoxStyle.OkOnly, Me.Text)
                        Me.Controls("txtPrompt" & p.ID.ToString).Focus()
                        Exit Sub
                    End If
                End If

                ' Blank answers are skipped, so Results can be shorter than Prompts and its
                ' positions need not match.
                If p.Response <> String.Empty Then StrResp.Add(p.Response)

            Next

            Results = StrResp

            ' The form is hidden rather than closed, leaving the instance alive so Results can
            ' still be read.
            Me.Hide()

        Catch ex As Exception
            WriteLog("PopUpPrompt. cmdSubmit.Click(): " & ex.Message, POSLoggerSeverity.Error)
            ' After an error the form hides anyway, and Results keeps its previous value, possibly
            ' Nothing.
            Me.Hide()
        End Try

    End Sub

End Class
