Imports System.Data.SQLite
Imports System.Text

Public Class frmPromptTare
    Private Class DataItem

        Private _Name As String
        Private _Value As Decimal
        Private _UID As Long
        Private _UniqueLookUp As String

        ''' <summary>
        ''' Value arrives as text and is converted to Decimal on assignment, so non-numeric text
        ''' throws here.
        ''' </summary>
        Public Sub New(ByVal Name As String, ByVal Value As String, ByVal UID As Long, ByVal UniqueLookUp As String)

            _Value = Value
            _Name = Name
            _UID = UID
            _UniqueLookUp = UniqueLookUp

        End Sub


        Public ReadOnly Property Value() As Decimal
            Get
                Return _Value
            End Get
        End Property

        Public ReadOnly Property UniqueLookUp() As String
            Get
                Return _UniqueLookUp
            End Get
        End Property

        Public ReadOnly Property UID() As Long
            Get
                Return _UID
            End Get
        End Property
       
        Public ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property

        Public Overrides Function ToString() As String


            Return _Name

        End Function


    End Class

    Private _SelectedCustomerListID As Long

    Public Sub New(ByVal SelectedCustomerListID As Long)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        _SelectedCustomerListID = SelectedCustomerListID
        'put the handle in the globals
        APP_Globals.SimpleTareHandle = Me.Handle

        ' Add any initialization after the InitializeComponent() call.

    End Sub

   
    Private WithEvents instTimer As Timer


    ''' <summary>
    ''' This is a one-shot timer, since Tick disables it. It refocuses once after MSDelay ms, only
    ''' if the form is visible and lacks focus.
    ''' </summary>
    Public Sub FocusThisForm(ByVal MSDelay As Integer)
        instTimer = New System.Windows.Forms.Timer
        instTimer.Interval = MSDelay
        instTimer.Enabled = True
    End Sub
    Sub instTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles instTimer.Tick
        instTimer.Enabled = False
        If Me.Visible = True Then
            If Me.ContainsFocus = False Then
                Me.Focus()
            End If
        End If
    End Sub


    Private Sub frmPromptTare_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim conn As New SQLiteConnection
        Dim cmd As SQLiteCommand = Nothing
        Dim dr As SQLiteDataReader = Nothing
        Try

            Dim AppPath As String = APP_Config.getAppSetting("DBPath")
            conn.ConnectionString = "Data Source=" & AppPath
            conn.Open()

            Dim sb As New StringBuilder
            sb.Append("SELECT UID, Name, LicensePlate, ")
            ' SQLite returns the first row of a scalar subquery, so this gives the most recently
            ' recorded tare. A truck with no tares gives NULL.
            sb.Append("(SELECT TareValue FROM TruckTares WHERE TruckTares.TrucksUID = Trucks.UID ORDER BY TruckTares.DteRecorded DESC) AS TareValue ")
            sb.Append("FROM Trucks ")
            ' Trucks stored with CustomerListID 0 are listed for every customer.
            sb.Append("WHERE (Trucks.CustomerListID = @CustomerListID OR Trucks.CustomerListID = 0) ")
            sb.Append("GROUP BY UID ORDER BY LicensePlate COLLATE NOCASE ")

            cmd = conn.CreateCommand()
            cmd.CommandText = sb.ToString()
            cmd.Parameters.AddWithValue("@CustomerListID", _SelectedCustomerListID)
            dr = cmd.ExecuteReader()
            ' Clearing stops a repeated Load from duplicating entries.
            Me.cmbTareValues.Items.Clear()
            If dr.HasRows Then
                While dr.Read
                    ' A truck without a tare is shown and stored as "0.0". The plate becomes
                    ' UniqueLookUp.
                    Me.cmbTareValues.Items.Add(New DataItem(dr("Name") & " - " & dr("LicensePlate") & " - " & IsNull(dr("TareValue"), "0.0"), IsNull(dr("TareValue"), "0.0"), CType(dr("UID"), Long), CType(dr("LicensePlate"), String)))
                End While
            End If
            dr.Close()
            cmd.Dispose()
            conn.Close()

        Catch ex As Exception
            ' On failure the dialog still opens with whatever rows were added. Only typed entry
            ' remains.
            WriteErrorLog(Now.ToString & " --- frmPromptTare.Load() --- " & ex.Message)
        Finally
            If dr IsNot Nothing Then dr.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            conn.Dispose()
        End Try

    End Sub

   
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub
    Private Function CheckForNullXML(ByVal incoming As Object, ByVal ValueToReturnIfNull As Object) As String
        'Oops name is wrong, but what the heck applies to both.
        'This function allows to read from an XML node and return
        'If there was a problem NULL is returned, this is used to
        'check for NULL and subsitute a default value
        On Error Resume Next
        'Convert to node
        Dim MaybeNode As System.Xml.XmlNode = incoming
        'Return default if node is NULL else return value of node
        If Not MaybeNode Is Nothing Then
            CheckForNullXML = incoming.innertext
        Else
            CheckForNullXML = ValueToReturnIfNull
        End If
    End Function
    Private Sub btnUseTare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUseTare.Click
        Try
            ' This only logs. Execution continues, and the assignments below then throw inside
            ' their own Try blocks and are logged there.
            If gPromptedTareValue Is Nothing Then
                WriteErrorLog(Now.ToString & " --- frmPromptTare.btnUseTare.Click(gPromptedTareValue is nul)")
            End If

        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- frmPromptTare.btnUseTare.Click(nul check) --- " & ex.Message)
        End Try

        'Enterted Value Selected Item thins that Selected Item is not nothing, So check if TB had an value
        Try
            ' No selected item means the operator typed into the box instead of picking a truck.
            If cmbTareValues.SelectedItem Is Nothing Then
                Try
                    Dim SelVal As String = cmbTareValues.Text
                    ' Non-numeric text is not taken: the dialog stays open for the operator to
                    ' correct it. An empty box leaves TareValue unchanged and the form hides below.
                    ' The typed path never sets UID, UniqueLookUp or TareDescription, so those
                    ' keep earlier values.
                    If SelVal <> String.Empty AndAlso Not IsNumeric(SelVal) Then Exit Sub
                    If IsNumeric(SelVal) Then
                        'if the value has a decimal take it as needed
                        If InStr(SelVal, ".") > 0 Then
                            gPromptedTareValue.TareValue = CDbl(SelVal)
                        Else
                            'read the site adjusted value for if we should assume a deciaml here
                            If CBool(APP_Config.getAppSetting("AssumeDecimal")) = True Then
                                Dim AssumeDecimalLocation As Integer = APP_Config.getAppSetting("AssumeDecimalLocation")
                                ' The implied decimal goes AssumeDecimalLocation digits from the
                                ' right. With a setting of 2, "12345" becomes "123.45". Input no
                                ' longer than the setting, such as "5" or "45", is taken as typed.
                                If SelVal.Length > AssumeDecimalLocation Then
                                    Dim NewValue As String = SelVal.Substring(0, SelVal.Length - AssumeDecimalLocation) & "."
                                    NewValue = NewValue & SelVal.Substring(SelVal.Length - AssumeDecimalLocation)
                                    gPromptedTareValue.TareValue = CDbl(NewValue)
                                Else
                                    gPromptedTareValue.TareValue = CDbl(SelVal)
                                End If
                            Else
                                gPromptedTareValue.TareValue = CDbl(SelVal)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    WriteErrorLog(Now.ToString & " --- frmPromptTare.btnUseTare.Click(Custom Tare) --- " & ex.Message)
                End Try

            Else
                ' The type must match exactly; a subclass of DataItem would be logged as unknown.
                If cmbTareValues.SelectedItem.GetType Is GetType(DataItem) Then
                    Try
                        Dim selectedTare As DataItem = cmbTareValues.SelectedItem
                        gPromptedTareValue.TareValue = Convert.ToDouble(selectedTare.Value)
                        gPromptedTareValue.UniqueLookUp = selectedTare.UniqueLookUp
                        gPromptedTareValue.UID = selectedTare.UID
                        gPromptedTareValue.TareDescription = selectedTare.Name
                    Catch ex As Exception
                        WriteErrorLog(Now.ToString & " --- frmPromptTare.btnUseTare.Click(PreSet Tare) --- " & ex.Message)
                    End Try
                Else
                    WriteErrorLog(Now.ToString & " --- frmPromptTare.btnUseTare.Click(Unknown Object Type) --- ")
                End If
            End If
            ' This hides rather than closes.
            Me.Hide()
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- frmPromptTare.btnUseTare.Click() --- " & ex.Message)
        End Try
    End Sub


    Private Sub cmbTareValues_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbTareValues.KeyPress
        If e.KeyChar = vbCr Then
            ' Enter acts as the Use button. Passing Nothing is fine because the handler never
            ' reads e.
            btnUseTare_Click(sender, Nothing)
        End If
    End Sub
End Class
