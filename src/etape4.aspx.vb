Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ZalriliaWeb.Commun.Modules
Imports Fw5_Sys.Files
Imports System.Text
Imports System.Web
Imports System.Web.Caching
Imports Fw5_Sys
Imports Fw5_WebSys
Imports Fw5_WebSys.Validation
Imports ZalriLiaWeb.DAL
Imports ZalriLiaWeb.DAL.Repository
Imports ZalriliaWeb.Commun
Imports ZalriliaWeb.Commun.Ressources
Imports ZalriliaWeb.Librairies.Managers
Imports System.IO
Imports System.Net.Mail
Imports System.Configuration
Imports System.Reflection
''' <summary>
''' Code-behind for the fourth step of a prospect's application, where the applicant confirms the
''' request, records a consent choice and uploads up to ten attachments before moving on to
''' etape5.aspx.
''' </summary>
Public Class etape4
    Inherits BasePage

    ''' <summary>
    ''' Set from the repository on each request that carries "e4" and a positive ProConEns. The
    ''' PieJoi1..PieJoi10 paths are then replaced with handler URLs for display.
    ''' </summary>
    Public Property Prospect As Prospect_InformationResult
    ''' <summary>
    ''' Only set when the prospect's FraFin flag is "O". It points the page at the blank form served
    ''' through the media handler, with its parameters encrypted.
    ''' </summary>
    Public Property UrlFraFinFile As String

    ''' <summary>
    ''' Runs on every load, so a post back repeats all of the preparation before any upload is
    ''' handled. Any validation failure is reported at the end through a client script call rather
    ''' than by throwing.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Starts as success so that the closing error script stays silent when the URL parameters
        ' are missing and nothing else runs.
        Dim validate As New Validate With {.Is = True}
        ' The content-type list and the extension list below are checked independently. A file
        ' must match one entry in each list, so "report.pdf" sent as "image/png" is still accepted
        ' because both values appear somewhere.
        Dim lstFileTypes As String() = {"application/pdf", "application/zip", "application/vnd.ms-excel", "application/msword", "application/x-zip-compressed", "image/jpeg", "image/png", "image/gif"}
        Dim lstFileExtensions As String() = {".pdf", ".zip", ".xls", ".doc", ".jpg", ".jpeg", ".png", ".gif"}
        ' Filled with ten blank entries before saving, so that indexes 0 to 9 exist for the
        ' repository call even when fewer files are posted.
        Dim lstFiles As New List(Of FileDes)

        Dim fileName As String = String.Empty

        ' The page only does anything when the decoded URL parameters contain "e4" and the
        ' enrolment id is positive. Otherwise it renders without labels or data.
        If Not UrlParams Is Nothing Then
            If UrlParams.ContainsKey("e4") Then
                If ProConEns > 0 Then
                    ' One repository instance serves the reads, the final validation call and
                    ' SendToConfirm. SendToConfirm receives it as a parameter, so it must be
                    ' called inside this Using block.
                    Using rp As New Repository.RepositoryDAO(CurrentManager.StringConnection)

                        ' Loads the prospect record first, because its DoControl result below
                        ' gates whether any post back processing happens.
                        Dim eleCurrent = rp.Prospect_ProEle_GetSingle(Ele)
                        Me.Prospect = rp.Prospect_Information(ProConEns)
                        ' The flag chooses between ten labelled slots with mandatory markers and
                        ' five generic "Pièce N°" labels. Only the "O" branch also sets
                        ' UrlFraFinFile.
                        If Me.Prospect.FraFin = "O" Then
                            CurrentManager.Params.Add("Pj1Label", "Dossier Franfinance rempli *")
                            CurrentManager.Params.Add("Pj2Label", "Emprunteur - Pièce d'identité Recto *")
                            CurrentManager.Params.Add("Pj3Label", "Emprunteur - Pièce d'identité Verso *")
                            ' The asterisk appears only when MonDevFmt exceeds 3000. For example,
                            ' 3000 gives no asterisk and 3000.01 gives one, which matches the
                            ' Select Case thresholds further down.
                            CurrentManager.Params.Add("Pj4Label", "Emprunteur - Justificatif de domicile " & If(Me.Prospect.MonDevFmt > 3000, "*", ""))
                            CurrentManager.Params.Add("Pj5Label", "Emprunteur - Justificatif de revenu " & If(Me.Prospect.MonDevFmt > 3000, "*", ""))
                            CurrentManager.Params.Add("Pj6Label", "Emprunteur - RIB *")
                            CurrentManager.Params.Add("Pj7Label", "Co-Emprunteur - Pièce d'identité Recto")
                            CurrentManager.Params.Add("Pj8Label", "Co-Emprunteur - Pièce d'identité Verso")
                            CurrentManager.Params.Add("Pj9Label", "Co-Emprunteur - Justificatif de domicile")
                            CurrentManager.Params.Add("Pj10Label", "Co-Emprunteur - Justificatif de revenu " & If(Me.Prospect.MonDevFmt > 3000, "", ""))
                            UrlFraFinFile = "../services/handlerMedia.ashx?v=" & CurrentManager.EncryptUrlParams("f=DossierFranFinance.pdf&frafin=1&ProConEns=" & ProConEns, True)
                        Else
                            CurrentManager.Params.Add("Pj1Label", "Pièce N°1")
                            CurrentManager.Params.Add("Pj2Label", "Pièce N°2")
                            CurrentManager.Params.Add("Pj3Label", "Pièce N°3")
                            CurrentManager.Params.Add("Pj4Label", "Pièce N°4")
                            CurrentManager.Params.Add("Pj5Label", "Pièce N°5")
                        End If

                        ' Replaces the initial success value. A failure here fills the server-side
                        ' alert and also stops the upload branch, because that branch requires
                        ' validate.Is.
                        validate = eleCurrent.DoControl(Nothing)
                        If Not validate.Is Then
                            ' Messages are joined into a single Bootstrap-style danger block, one
                            ' description per line.
                            Me.ServerAlerte.Text = "<div class=""alert alert-danger"">"
                            For Each message In validate.Messages
                                Me.ServerAlerte.Text &= message.Description & "<br/>"
                            Next
                            Me.ServerAlerte.Text &= "</div>"
                        End If
                        ' Converts each non-empty stored file name into an encrypted handler URL
                        ' so the page can link to it. Empty slots stay empty, which lets the
                        ' markup tell uploaded slots from free ones.
                        Using im As New FilesManager(CurrentManager.RessourcePath, CurrentManager.Themes.Name)
                            If Not String.IsNullOrWhiteSpace(Me.Prospect.PieJoi1) Then _
                                Me.Prospect.PieJoi1 = "../services/handlerMedia.ashx?v=" & CurrentManager.EncryptUrlParams("f=" & Me.Prospect.PieJoi1, True)
                            If Not String.IsNullOrWhiteSpace(Me.Prospect.PieJoi2) Then _
                                Me.Prospect.PieJoi2 = "../services/handlerMedia.ashx?v=" & CurrentManager.EncryptUrlParams("f=" & Me.Prospect.PieJoi2, True)
                            If Not String.IsNullOrWhiteSpace(Me.Prospect.PieJoi3) Then _
                                Me.Prospect.PieJoi3 = "../services/handlerMedia.ashx?v=" & CurrentManager.EncryptUrlParams("f=" & Me.Prospect.PieJoi3, True)
                            If Not String.IsNullOrWhiteSpace(Me.Prospect.PieJoi4) Then _
                                Me.Prospect.PieJoi4 = "../services/handlerMedia.ashx?v=" & CurrentManager.EncryptUrlParams("f=" & Me.Prospect.PieJoi4, True)
                            If Not String.IsNullOrWhiteSpace(Me.Prospect.PieJoi5) Then _
                                Me.Prospect.PieJoi5 = "../services/handlerMedia.ashx?v=" & CurrentManager.EncryptUrlParams("f=" & Me.Prospect.PieJoi5, True)
                            If Not String.IsNullOrWhiteSpace(Me.Prospect.PieJoi6) Then _
                                Me.Prospect.PieJoi6 = "../services/handlerMedia.ashx?v=" & CurrentManager.EncryptUrlParams("f=" & Me.Prospect.PieJoi6, True)
                            If Not String.IsNullOrWhiteSpace(Me.Prospect.PieJoi7) Then _
                                Me.Prospect.PieJoi7 = "../services/handlerMedia.ashx?v=" & CurrentManager.EncryptUrlParams("f=" & Me.Prospect.PieJoi7, True)
                            If Not String.IsNullOrWhiteSpace(Me.Prospect.PieJoi8) Then _
                                Me.Prospect.PieJoi8 = "../services/handlerMedia.ashx?v=" & CurrentManager.EncryptUrlParams("f=" & Me.Prospect.PieJoi8, True)
                            If Not String.IsNullOrWhiteSpace(Me.Prospect.PieJoi9) Then _
                                Me.Prospect.PieJoi9 = "../services/handlerMedia.ashx?v=" & CurrentManager.EncryptUrlParams("f=" & Me.Prospect.PieJoi9, True)
                            If Not String.IsNullOrWhiteSpace(Me.Prospect.PieJoi10) Then _
                                Me.Prospect.PieJoi10 = "../services/handlerMedia.ashx?v=" & CurrentManager.EncryptUrlParams("f=" & Me.Prospect.PieJoi10, True)
                        End Using
                        ' Uploads are processed only on post back, while neither EtaVer nor EtaVal
                        ' is set and the record check passed. A locked file therefore ignores any
                        ' posted data.
                        If IsPostBack And Not Statut.EtaVer And Not Statut.EtaVal AndAlso validate.Is Then
                            ' A zero amount blocks submission before checkbox or file checks. The
                            ' message carries only a field name for the client script to use.
                            If Me.Prospect.MonDevFmt = 0 Then
                                validate.Is = False
                                validate.Messages.Add(New Validate.Message With {.FieldName = "Montant", .Description = ""})
                            Else

                                ' The certification checkbox is required. When it is unchecked,
                                ' the Else branch reports "Message" and "AutCer" and nothing is
                                ' saved.
                                If Me.AutCer.Checked Then
                                    If validate.Is Then
                                        If Me.Prospect.FraFin = "O" Then
                                            ' Size checks run only for the "O" flag. Other
                                            ' prospects skip straight to the type check and
                                            ' saving, with no per-file size limit.
                                            Select Case Me.Prospect.MonDevFmt
                                                ' At 3000 or less, slots 4, 5 and 10 are not
                                                ' size-checked. Each call runs only while the
                                                ' previous ones succeeded, so the first failing
                                                ' slot's message is the one kept.
                                                Case Is <= 3000
                                                    validate = DoControlFile(Me.PieJoi1.PostedFile, 1)
                                                    If validate.Is Then validate = DoControlFile(Me.PieJoi2.PostedFile, 2)
                                                    If validate.Is Then validate = DoControlFile(Me.PieJoi3.PostedFile, 3)
                                                    If validate.Is Then validate = DoControlFile(Me.PieJoi6.PostedFile, 6)
                                                    If validate.Is Then validate = DoControlFile(Me.PieJoi7.PostedFile, 7)
                                                    If validate.Is Then validate = DoControlFile(Me.PieJoi8.PostedFile, 8)
                                                    If validate.Is Then validate = DoControlFile(Me.PieJoi9.PostedFile, 9)

                                                    ' Adds a generic "PieJoiErr" marker next to the
                                                    ' slot-specific message so that the client can flag
                                                    ' the attachment section as a whole.
                                                    If Not validate.Is Then validate.Messages.Add(New Validate.Message With {.FieldName = "PieJoiErr", .Description = ""})

                                                ' Above 3000 all ten slots go through DoControlFile
                                                ' in order, again stopping at the first failure.
                                                Case Else
                                                    validate = DoControlFile(Me.PieJoi1.PostedFile, 1)
                                                    If validate.Is Then validate = DoControlFile(Me.PieJoi2.PostedFile, 2)
                                                    If validate.Is Then validate = DoControlFile(Me.PieJoi3.PostedFile, 3)
                                                    If validate.Is Then validate = DoControlFile(Me.PieJoi4.PostedFile, 4)
                                                    If validate.Is Then validate = DoControlFile(Me.PieJoi5.PostedFile, 5)
                                                    If validate.Is Then validate = DoControlFile(Me.PieJoi6.PostedFile, 6)
                                                    If validate.Is Then validate = DoControlFile(Me.PieJoi7.PostedFile, 7)
                                                    If validate.Is Then validate = DoControlFile(Me.PieJoi8.PostedFile, 8)
                                                    If validate.Is Then validate = DoControlFile(Me.PieJoi9.PostedFile, 9)
                                                    If validate.Is Then validate = DoControlFile(Me.PieJoi10.PostedFile, 10)
                                                    If Not validate.Is Then validate.Messages.Add(New Validate.Message With {.FieldName = "PieJoiErr", .Description = ""})
                                            End Select

                                        End If
                                    End If

                                    ' Type checking and saving happen only after the size checks.
                                    ' This keeps oversize uploads from reaching disk.
                                    If validate.Is Then
                                        For i = 1 To 10
                                            lstFiles.Add(New FileDes With {.FileName = "", .FileNamePhy = ""})
                                        Next

                                        ' The first pass checks every non-empty posted file before
                                        ' anything is written, so one bad type prevents all saves.
                                        ' The error field name uses the file's position plus one,
                                        ' for example the third input reports "PieJoi3".
                                        For fil = 0 To HttpContext.Current.Request.Files.Count - 1
                                            Dim postedFile = HttpContext.Current.Request.Files(fil)
                                            fileName = System.IO.Path.GetFileName(postedFile.FileName)
                                            If Not String.IsNullOrWhiteSpace(fileName) Then
                                                ' ContentType and the extension are normalised to
                                                ' trimmed lower case, so "Scan.JPG" sent as
                                                ' "IMAGE/JPEG" is treated like ".jpg" with
                                                ' "image/jpeg".
                                                Dim contentType As String = If(postedFile.ContentType, String.Empty).Trim().ToLowerInvariant()
                                                Dim extension As String = If(System.IO.Path.GetExtension(fileName), String.Empty).ToLowerInvariant()
                                                If Not lstFileTypes.Contains(contentType) OrElse Not lstFileExtensions.Contains(extension) Then
                                                    validate.Messages.Add(New Validate.Message With {.FieldName = "PieJoi" & (fil + 1).ToString(), .Description = "Le type de fichier n'est pas autorisé."})
                                                    validate.Is = False
                                                End If
                                            End If
                                        Next

                                        ' The second pass writes the files. A slot in lstFiles is
                                        ' found by the file's position in Request.Files, so the
                                        ' order of the file inputs in the form decides which
                                        ' database column each file lands in.
                                        For fil = 0 To HttpContext.Current.Request.Files.Count - 1
                                            ' Stops at the first failed save. Files already
                                            ' written before the failure stay on disk, and later
                                            ' ones are never attempted.
                                            If Not validate.Is Then Exit For
                                            fileName = System.IO.Path.GetFileName(HttpContext.Current.Request.Files(fil).FileName)
                                            If Not String.IsNullOrWhiteSpace(fileName) Then

                                                ' FileName keeps the client's original name for
                                                ' display, while FileNamePhy below is the name
                                                ' actually used on disk.
                                                lstFiles(fil).FileName = fileName
                                                ' The enrolment id, a new GUID and the original
                                                ' extension make the stored name unique, for example
                                                ' "1234-<guid>.pdf", so repeated uploads of
                                                ' "cni.jpg" never overwrite each other.
                                                lstFiles(fil).FileNamePhy = ProConEns.ToString & "-" & Guid.NewGuid.ToString & System.IO.Path.GetExtension(fileName)
                                                Using im As New FilesManager(CurrentManager.RessourcePath, CurrentManager.Themes.Name)
                                                    Try
                                                        ' Saves into the physical ProEle folder resolved by
                                                        ' FilesManager. An exception is turned into a
                                                        ' user-facing message instead of propagating.
                                                        HttpContext.Current.Request.Files(fil).SaveAs(im.GetUrlForSaving(FilesManager.EFolderEnvironnement.Physique, im.GetFolderName(FilesManager.ETypeFile.ProEle), lstFiles(fil).FileNamePhy))
                                                    Catch ex As Exception
                                                        validate.Messages.Add(New Validate.Message With {.FieldName = "server", .Description = "Impossible d'enregistrer le fichier, merci de prévenir l'école."})
                                                        validate.Is = False
                                                    End Try
                                                End Using
                                            End If
                                        Next

                                        If validate.Is Then
                                            ' Passes all ten stored names and then all ten
                                            ' original names. Empty slots send empty strings. The
                                            ' returned code decides between redirecting, cleaning
                                            ' up and reporting an error.
                                            Select Case rp.Prospect_ProConEns_Validate(ProConEns, Fw5_Sys.Defaut.Formatage.BooleanToSql(Me.AutRec.Checked), lstFiles(0).FileNamePhy, lstFiles(1).FileNamePhy, lstFiles(2).FileNamePhy, lstFiles(3).FileNamePhy, lstFiles(4).FileNamePhy, lstFiles(5).FileNamePhy, lstFiles(6).FileNamePhy, lstFiles(7).FileNamePhy, lstFiles(8).FileNamePhy, lstFiles(9).FileNamePhy, lstFiles(0).FileName, lstFiles(1).FileName, lstFiles(2).FileName, lstFiles(3).FileName, lstFiles(4).FileName, lstFiles(5).FileName, lstFiles(6).FileName, lstFiles(7).FileName, lstFiles(8).FileName, lstFiles(9).FileName)

                                                ' Success. errorCode stays 0 for the "O" flag and
                                                ' otherwise takes SendToConfirm's result before the
                                                ' redirect.
                                                Case 1
                                                    Dim errorCode As Integer
                                                    If Me.Prospect.FraFin = "O" Then

                                                        ' General parameters supply the notification
                                                        ' recipient and the sender address. The mail links
                                                        ' back to this page's absolute URL so the recipient
                                                        ' can view the pieces.
                                                        Dim prg = rp.Admin_ParGen_GetSingle
                                                        Dim sujetEma = "FRANFINANCE : Pièces jointes envoyés - prospect N° (" & Me.Prospect.ProEle & ") - " & Me.Prospect.Nom
                                                        Dim messageEma = "<table bgcolor=""#FFFFFF"" align=""center"" width=""700"" border=""0"" cellspacing=""0"" cellpadding=""0"" style=""font:14px/20px Arial, Helvetica, sans-serif; color:#4b433e;""><tr><td>"
                                                        messageEma &= "<h4>FRANFINANCE : </h4><p>" & Me.Prospect.Civ & " " & Me.Prospect.Nom & " - (" & Me.Prospect.ProEle & ") a uploadé les pièces du dossier.</p><br><p>Vous pouvez les visualiser en cliquant <a href=""" & Request.Url.AbsoluteUri & """>ici</a></p>"
                                                        messageEma &= "</td></tr></table>"
                                                        ' With no recipient configured, the notification is
                                                        ' silently skipped and the redirect still happens.
                                                        If Not String.IsNullOrWhiteSpace(prg.FraFinEma) Then
                                                            Using mainCtrl As New Modules.Prospect(CurrentManager, Me.Prospect)
                                                                mainCtrl.Modele = New ModEma With {.Tit = sujetEma, .Des = sujetEma, .Obs = messageEma, .TypMod = 1}
                                                                mainCtrl.SendMail(0, prg.EmaEco, prg.FraFinEma, False, New Dictionary(Of String, String))
                                                            End Using
                                                        End If
                                                    Else
                                                        ' SendToConfirm returns 0, 1 or 3, and the code is
                                                        ' forwarded to etape5 as "err" so the next page can
                                                        ' react to a mail failure.
                                                        errorCode = SendToConfirm(rp)
                                                    End If
                                                    ' Carries the enrolment, the prospect, the contact,
                                                    ' the error code and the current mode in one
                                                    ' encrypted parameter. Passing True ends the
                                                    ' response, so nothing after this line runs on
                                                    ' success.
                                                    Response.Redirect("etape5.aspx?v=" & CurrentManager.EncryptUrlParams("y=" & ProConEns & "&x=" & Ele.ToString & "&e5=1&t=" & TelCon.TelCon & "&err=" & errorCode.ToString & "&mode=" & UrlParams("mode"), True), True)
                                                ' A -1 result removes the files written in this
                                                ' request, since the database did not accept them.
                                                ' The physical name of each entry with a non-empty
                                                ' original name is deleted.
                                                Case -1
                                                    Using im As New FilesManager(CurrentManager.RessourcePath, CurrentManager.Themes.Name)
                                                        ' A deletion failure only adds a message and the
                                                        ' loop continues, so one stuck file does not stop
                                                        ' cleanup of the others.
                                                        For Each file In lstFiles
                                                            If Not String.IsNullOrWhiteSpace(file.FileName) Then
                                                                Try
                                                                    im.Delete(im.GetUrlForSaving(FilesManager.EFolderEnvironnement.Physique, im.GetFolderName(FilesManager.ETypeFile.ProEle), ""), file.FileNamePhy)
                                                                Catch ex As Exception
                                                                    validate.Messages.Add(New Validate.Message With {.FieldName = "server", .Description = "Impossible d'enregistrer le fichier, merci de prévenir l'école."})
                                                                End Try
                                                            End If
                                                        Next
                                                    End Using
                                                    validate.Messages.Add(New Validate.Message With {.FieldName = "Probleme", .Description = ""})
                                                    validate.Is = False
                                                ' Any other result is reported with the same generic
                                                ' "Probleme" marker, but the saved files are left in
                                                ' place.
                                                Case Else
                                                    validate.Messages.Add(New Validate.Message With {.FieldName = "Probleme", .Description = ""})
                                                    validate.Is = False
                                            End Select
                                        End If
                                    End If
                                Else
                                    ' Reached when the certification box is unchecked. Two markers
                                    ' let the client highlight both the general message area and
                                    ' the checkbox itself.
                                    validate.Messages.Add(New Validate.Message With {.FieldName = "Message", .Description = ""})
                                    validate.Messages.Add(New Validate.Message With {.FieldName = "AutCer", .Description = ""})
                                    validate.Is = False
                                End If
                            End If
                        End If

                        ' Both checkboxes are locked once either EtaVer or EtaVal is set, matching
                        ' the condition that blocks post back processing.
                        Me.AutCer.Disabled = Statut.EtaVer OrElse Statut.EtaVal
                        Me.AutRec.Disabled = Statut.EtaVer OrElse Statut.EtaVal
                        ' An EtaDI above 4 forces the certification box on for display, for
                        ' example when a file has already gone past this step.
                        If Statut.EtaDI > 4 Then Me.AutCer.Checked = True

                        ' Resets the consent box from the prospect record loaded at the start of
                        ' the request, overriding what was posted once processing has finished.
                        Me.AutRec.Checked = Fw5_Sys.Defaut.Formatage.BooleanFromSql(Me.Prospect.AutRec)
                    End Using
                End If
            End If
        End If
        ' Messages are sent to the client as a DI.error.read call. A failure with no messages,
        ' such as a DoControlFile result without text, produces no script.
        If Not validate.Is AndAlso validate.Messages.Count > 0 Then
            CurrentManager.Script.Append(" DI.error.read(" & validate.ReadMessages & ",'Nous avons détecté des erreurs...');")
        End If
    End Sub


    ''' <summary>
    ''' Builds and sends the applicant's confirmation mail, records it through the repository and
    ''' copies a short summary to the sender. Returns 0 on success, 1 if the main mail could not be
    ''' created and 3 if the record could not be stored.
    ''' </summary>
    Private Function SendToConfirm(rp As Repository.RepositoryDAO) As Integer
        Dim template As New StringBuilder()
        Dim messageEma As New StringBuilder()
        ' EmaId is a new GUID used to track this particular message, and it is echoed in the
        ' alternate SMTP header below.
        Dim email As New ProEleEma With {
            .Ema = Me.Prospect.Ema,
            .TelCon = TelCon.TelCon,
            .ProEle = Ele,
            .DatMaj = Fw5_Sys.Defaut.Formatage.DateToSql(Date.Today),
            .EmaId = Guid.NewGuid().ToString()
        }
        Dim fs As StreamReader = Nothing

        ' Reads the HTML template Modeles\DI\Modele.html from the physical resources folder. Its
        ' placeholders are replaced further down.
        Using im As New FilesManager(CurrentManager.RessourcePath, CurrentManager.Themes.Name)
            fs = New StreamReader(im.GetUrlForSaving(Fw5_Sys.Files.FileManager.EFolderEnvironnement.Physique, "Modeles\DI", "Modele.html"))
            template.Append(fs.ReadToEnd())
            fs.Close()
        End Using
        Using mailer As New Modules.Mailer
            'Marketing
            mailer.Headers.Add("X-Mailjet-Prio", 2)
            mailer.Headers.Add("X-Mailjet-TrackOpen", "1")
            mailer.Headers.Add("X-Mailjet-TrackClick", "1")
            'Marketing
            Dim prg = rp.Admin_ParGen_GetSingle

            ' Only one SMTP host value changes the setup. For it, server, user and password come
            ' from the "Other" AppSettings keys, and any other host keeps the mailer's defaults.
            Select Case prg.MailSMTP
                Case "smtp.sendgrid.net"

                    ' Clears the default tracking headers so only the JSON header below is sent
                    ' through that server.
                    mailer.Headers.Clear()
                    mailer.Server = ConfigurationManager.AppSettings("MailServerOther")
                    mailer.User = ConfigurationManager.AppSettings("MailUserOther")
                    mailer.Mdp = ConfigurationManager.AppSettings("MailPasswordOther")
                    ' A JSON header tagging the message with the theme name as category and the
                    ' EmaId, so delivery events can be matched back to the stored record.
                    mailer.Headers.Add("X-SMTPAPI", "{""category"":[""" & CurrentManager.Themes.Name & """],""unique_args"":{""emaId"":""" & email.EmaId & """}}")
                Case Else
            End Select

            email.Obs = template.ToString

            email.Des = "Confirmation de demande d'inscription"

            Using mainCtrl As New Modules.Prospect(CurrentManager, Prospect)

                ' The consent choice selects the mail model. Type 4 is used when AutRec is checked
                ' and type 3 otherwise.
                Dim modeleEma As Admin_ModEma_GetSingleByTypModResult
                If AutRec.Checked Then
                    modeleEma = rp.Admin_ModEma_GetSingleByTypMod(4)
                Else
                    modeleEma = rp.Admin_ModEma_GetSingleByTypMod(3)
                End If

                With template
                    If Not modeleEma Is Nothing Then
                        ' @Mail receives the model's text followed by the HTML summary of the
                        ' prospect. Without a model, only the summary is inserted.
                        .Replace("@Mail", modeleEma.Obs & "<br/>" & mainCtrl.Recapitulatif(Modules.Prospect.EFormatProspect.Html))
                    Else
                        .Replace("@Mail", mainCtrl.Recapitulatif(Modules.Prospect.EFormatProspect.Html))
                    End If
                    .Replace("@Tel.Nom", TelCon.Nom)
                    .Replace("@Tel.Ema", TelCon.Ema)
                    .Replace("@Tel.Tel1", TelCon.Tel1)

                    .Replace("@Pro.Nom", Prospect.Nom)
                    .Replace("@Pro.Pre", Prospect.Pre)
                    .Replace("@Pro.Civ", Prospect.Civ)
                    ' Every readable String property of the current school fills a matching
                    ' "@Eco.<PropertyName>" placeholder. A property named Email, for instance,
                    ' replaces "@Eco.Email", and new string properties become usable in the
                    ' template without code changes.
                    For Each Field As System.Reflection.PropertyInfo In EcoleCurrent.GetType().GetProperties()
                        If Field.CanRead AndAlso Field.PropertyType.FullName = "System.String" Then

                            .Replace("@Eco." & Field.Name, Field.GetValue(EcoleCurrent, Nothing))

                        End If
                    Next
                    ' The date is formatted with the current culture, so month names follow the
                    ' server's culture settings.
                    .Replace("@ProConEns.DatVal", Date.Today.ToString("dd MMMM yyyy"))
                End With
                email.Obs = template.ToString
            End Using

            Dim MailTo As String = String.Empty
            ' In debug mode, every confirmation goes to the MailDebug address instead of the
            ' applicant.
            If CBool(ConfigurationManager.AppSettings("IsDebug")) Then
                MailTo = ConfigurationManager.AppSettings("MailDebug")
            Else
                MailTo = email.Ema
            End If

            Dim MailFrom As String = EcoleCurrent.Email

            ' The contact's own address, trimmed, takes precedence over the school's address as
            ' sender when one is set.
            If Not String.IsNullOrWhiteSpace(TelCon.Ema) Then MailFrom = TelCon.Ema.Trim()

            ' The mail is stored through rp.Create only after Create succeeds. A mailer failure
            ' returns 1 without writing anything.
            If mailer.Create(MailTo, MailFrom, email.Des, email.Obs, "") Then
                Dim validate = rp.Create(email)
                If validate.Is Then

                    ' Builds the internal summary with the prospect number, file number, name and
                    ' the applicant's address, which is used even in debug mode.
                    messageEma.Append("<h3>Confirmation de demande d'inscription</h3><strong>Référence :</strong><br/>Prospect N° " & email.ProEle & "<br/>N°Dossier : " & ProConEns.ToString & "<br/>Nom : " & Prospect.Nom.Trim() & " " & Prospect.Pre.Trim() & "<br/>Email : " & email.Ema)

                    ' The copy goes to the sender address chosen above. Its result is not checked
                    ' and does not affect the return code.
                    mailer.Create(MailFrom, "NoReply@ecole.example", "Confirmation de demande d'inscription du prospect N° " & email.ProEle & " - " & Prospect.Nom.Trim() & " " & Prospect.Pre.Trim(), messageEma.ToString, "")
                Else
                    ' The mail has already gone out at this point, so 3 means sent but not
                    ' recorded.
                    Return 3
                End If
            Else
                Return 1
            End If
        End Using
        ' Reached only when both the mail and its record succeeded.
        Return 0
    End Function


    ''' <summary>
    ''' Checks a single posted file against the size limit and reports the error on "PieJoi" plus
    ''' the slot number. Presence, name and type are not checked here.
    ''' </summary>
    Private Function DoControlFile(pieJoi As System.Web.HttpPostedFile, index As Integer) As Validate
        Dim validate As New Validate()
        ' For a missing or unnamed file it returns a freshly constructed Validate untouched, so
        ' the outcome for an empty slot depends on that type's default state.
        If pieJoi Is Nothing Then Return validate
        If String.IsNullOrWhiteSpace(pieJoi.FileName) Then Return validate
        Dim taille As Long = pieJoi.ContentLength
        ' ContentLength is in bytes. A file of 2,500,000 bytes passes and one of 2,500,001 bytes
        ' fails.
        If taille > 2500000 Then
            validate.Is = False
            validate.Messages.Add(New Validate.Message With {.FieldName = "PieJoi" & index.ToString(), .Description = "Le poids max est dépassé."})
        Else
            validate.Is = True
        End If
        Return validate
    End Function

End Class
