' Fills a read-only shipment form page from values already stored in the session, during page
' Init. The "inquiry" query-string flag chooses which set of session keys is read: inquiry keys
' start with "Inq", normal keys have no prefix. A CConfig object loaded from _configFilePath
' decides which sections are shown or hidden, and it can rename several field captions. Session
' text is HTML-encoded before it goes into labels, because some labels also carry their own "<br
' />" markup. Any failure is logged, and the page still renders with whatever fields were set
' before the error.
Imports AlvoTor
Imports log4net
Public Class RTSForm
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' One logger per page class; Page_Disposed clears the reference.
    ''' </summary>
    Private log As log4net.ILog = log4net.LogManager.GetLogger(GetType(RTSForm))

    Private Sub RTSForm_Init(sender As Object, e As EventArgs) Handles Me.Init
        log.Debug("RTSForm Page - Me.Init")
        LoadPage()
    End Sub

    Private Sub LoadPage()

        Dim oConfig As CConfig = Nothing

        Try
            log.Debug("Beginning RTS Form load")

            ' Configuration is read fresh on every request and released in the Finally block.
            oConfig = New CConfig(_configFilePath)

            Dim bIsInquiry As Boolean = False
            If Request.QueryString("inquiry") IsNot Nothing Then
                ' CBool accepts values such as "True", "false" or "1". Other text throws, and the
                ' outer Catch then skips the whole form.
                bIsInquiry = CBool(Request.QueryString("inquiry"))
            End If

            ' With the prefix, a key such as "ShipDate" becomes "InqShipDate" for inquiries.
            Dim prefix As String = String.Empty
            If bIsInquiry Then
                prefix = "Inq"
            End If

            Me.lblShipDate.Text = Server.HtmlEncode(Session(prefix & "ShipDate"))
            If bIsInquiry Then
                ' The result is the user, a line break, the sender name, four non-breaking spaces,
                ' then ZIP followed by state.
                Me.lblSender.Text = String.Format("{0}<br />{1}&nbsp;&nbsp;&nbsp;&nbsp;{2} {3}", _
                                                    Server.HtmlEncode(Session("InqUser")), _
                                                    Server.HtmlEncode(Session("InqShipFromName")), _
                                                    Server.HtmlEncode(Session("InqShipFromZip")), _
                                                    Server.HtmlEncode(Session("InqShipFromState")))
            Else
                ' Normal requests take company details from the object stored under "UFD" rather
                ' than from separate session keys.
                Me.lblSender.Text = String.Format("{0}<br />{1}&nbsp;&nbsp;&nbsp;&nbsp;{2} {3}", _
                                                    Server.HtmlEncode(Session("User")), _
                                                    Server.HtmlEncode(Session("UFD").CompanyName), _
                                                    Server.HtmlEncode(Session("UFD").CompanyZIPCode), _
                                                    Server.HtmlEncode(Session("UFD").CompanyState))
            End If

            Me.imgBarcode.ImageUrl = Session(prefix & "BarcodeURL")

            Me.lblRTSNumber.Text = Server.HtmlEncode(Session(prefix & "RTSID"))

            ' All three account sections follow the same rules. A config flag off hides the panel,
            ' and a rename replaces the caption and adds a colon. A blank number shows nothing;
            ' otherwise the number shows alone or as "number - name", for example "100 - Sales".
            If oConfig.DisplayAccount1Section Then
                If oConfig.RenameAccount1 <> String.Empty Then
                    Me.lblAcct1Field.InnerText = oConfig.RenameAccount1 & ":"
                End If
                ' In VB a missing session value (Nothing) compares equal to String.Empty, so an
                ' absent number is treated as blank.
                If Session(prefix & "Acct1Number") = String.Empty Then
                    Me.lblAccount1.Text = ""
                Else
                    If Session(prefix & "Acct1Name") = String.Empty Then
                        Me.lblAccount1.Text = Server.HtmlEncode(Session(prefix & "Acct1Number"))
                    Else
                        Me.lblAccount1.Text = Server.HtmlEncode(Session(prefix & "Acct1Number")) & " - " & Server.HtmlEncode(Session(prefix & "Acct1Name"))
                    End If
                End If
            Else
                Me.pnlAcct1.Visible = False
            End If

            If oConfig.DisplayAccount2Section Then
                If oConfig.RenameAccount2 <> String.Empty Then
                    Me.lblAcct2Field.InnerText = oConfig.RenameAccount2 & ":"
                End If
                If Session(prefix & "Acct2Number") = String.Empty Then
                    Me.lblAccount2.Text = ""
                Else
                    If Session(prefix & "Acct2Name") = String.Empty Then
                        Me.lblAccount2.Text = Server.HtmlEncode(Session(prefix & "Acct2Number"))
                    Else
                        Me.lblAccount2.Text = Server.HtmlEncode(Session(prefix & "Acct2Number")) & " - " & Server.HtmlEncode(Session(prefix & "Acct2Name"))
                    End If
                End If
            Else
                Me.pnlAcct2.Visible = False
            End If

            If oConfig.DisplayAccount3Section Then
                If oConfig.RenameAccount3 <> String.Empty Then
                    Me.lblAcct3Field.InnerText = oConfig.RenameAccount3 & ":"
                End If
                If Session(prefix & "Acct3Number") = String.Empty Then
                    Me.lblAccount3.Text = ""
                Else
                    If Session(prefix & "Acct3Name") = String.Empty Then
                        Me.lblAccount3.Text = Server.HtmlEncode(Session(prefix & "Acct3Number"))
                    Else
                        Me.lblAccount3.Text = Server.HtmlEncode(Session(prefix & "Acct3Number")) & " - " & Server.HtmlEncode(Session(prefix & "Acct3Name"))
                    End If
                End If
            Else
                Me.pnlAcct3.Visible = False
            End If

            If oConfig.DisplayShipToAddressSection Then
                ' CStr and Trim turn a missing value into an empty string, so an absent attention
                ' line just hides the label.
                If Trim(CStr(Session(prefix & "ShipToAttn"))).Length > 0 Then
                    Me.lblShipToAttn.Text = Server.HtmlEncode(Session(prefix & "ShipToAttn")) & "<br />"
                    Me.lblShipToAttn.Visible = True
                Else
                    Me.lblShipToAttn.Visible = False
                End If
                ' Each address line ends with its own break, so a hidden label leaves no empty
                ' line.
                Me.lblShipToName.Text = Server.HtmlEncode(Session(prefix & "ShipToName")) & "<br />"
                Me.lblShipToAdd1.Text = Server.HtmlEncode(Session(prefix & "ShipToAdd1")) & "<br />"
                ' Trim is called on the stored object itself, so this key must exist. A missing
                ' key raises an exception, which stops loading at the Catch.
                If Session(prefix & "ShipToAdd2").trim = String.Empty Then
                    Me.lblShipToAdd2.Visible = False
                Else
                    Me.lblShipToAdd2.Text = Server.HtmlEncode(Session(prefix & "ShipToAdd2")) & "<br />"
                End If
                If Session(prefix & "ShipToAdd3").trim = String.Empty Then
                    Me.lblShipToAdd3.Visible = False
                Else
                    Me.lblShipToAdd3.Text = Server.HtmlEncode(Session(prefix & "ShipToAdd3")) & "<br />"
                End If
                Me.lblShipToCity.Text = Server.HtmlEncode(Session(prefix & "ShipToCity"))
                If Session(prefix & "ShipToState").trim = String.Empty Then
                    Me.lblShipToState.Visible = False
                Else
                    Me.lblShipToState.Text = Server.HtmlEncode(Session(prefix & "ShipToState"))
                End If
                If Session(prefix & "ShipToZIP").trim = String.Empty Then
                    Me.lblShipToZIP.Visible = False
                Else
                    Me.lblShipToZIP.Text = Server.HtmlEncode(Session(prefix & "ShipToZIP"))
                End If
            Else
                Me.pnlFormShipTo.Visible = False
            End If

            ' Inquiries always show the stored carrier. Normal requests show it only when either
            ' carrier option is enabled in config.
            If bIsInquiry Then
                Me.lblClass.Text = Server.HtmlEncode(Session(prefix & "Carrier"))
            Else
                ' Or evaluates both config properties, unlike OrElse.
                If oConfig.DisplayCarrierDropDownList Or oConfig.DisplayCarrierBestWay Then
                    Me.lblClass.Text = Server.HtmlEncode(Session("Carrier"))
                Else
                    Me.pnlCarrier.Visible = False
                End If
            End If

            If oConfig.DisplayShippingNotesSection Then
                If oConfig.RenameNotes <> String.Empty Then
                    Me.lblNotesField.InnerText = oConfig.RenameNotes & ":"
                End If
                Me.txtNotes.Text = Session(prefix & "Notes")
            Else
                Me.pnlNotes.Visible = False
            End If

            log.Debug("Successfully loaded RTS Form")

        Catch ex As Exception
            ' Fields filled before the failure keep their values; the rest keep their markup
            ' defaults.
            log.Error("RTSForm.LoadPage", ex)   ' log error and continue
        Finally
            oConfig = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Drops the logger reference when the page object is disposed.
    ''' </summary>
    Private Sub Page_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed

        log = Nothing

    End Sub


End Class
