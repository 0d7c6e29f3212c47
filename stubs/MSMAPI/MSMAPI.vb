' Stand-in for MSMAPI (the MSMAPI32.OCX Simple MAPI controls MAPISession / MAPIMessages).
' There is no mail client to hand the message to, so Send writes the composed message, with its attachments,
' as an unsent .eml file (RFC 822 / MIME, "X-Unsent: 1") into the outbox folder
' <Documents>/Outbox (Environment.SpecialFolder.MyDocuments + "Outbox"); any mail client opens it there.
Imports System.IO
Imports System.Text

Namespace MSMAPI

    Public Enum AttachTypeConstants
        mapData = 0
        mapEOLE = 1
        mapSOLE = 2
    End Enum

    Public Class MAPISession
        Private Shared _next As Integer
        Public Property DownLoadMail As Boolean = True
        Public Property LogonUI As Boolean = True
        Public Property NewSession As Boolean
        Public Property UserName As String = ""
        Public Property Password As String = ""
        Public ReadOnly Property SessionID As Integer

        ''' <summary>
        ''' Only gives the session a number from a shared counter. UserName, Password, LogonUI and
        ''' NewSession are not read, whereas MSMAPI logs on to the mail system.
        ''' </summary>
        Public Sub SignOn()
            _next += 1
            _SessionID = _next
        End Sub
        Public Sub SignOff()
            _SessionID = 0
        End Sub
    End Class

    Public Class MAPIMessages
        Private Class Attachment
            Public PathName As String = "", Name As String = ""
            Public Type As AttachTypeConstants
        End Class
        Private ReadOnly _att As New List(Of Attachment)
        Private _index As Integer

        Public Property SessionID As Integer
        Public Property AddressModifiable As Boolean
        Public Property AddressResolveUI As Boolean
        Public Property FetchSorted As Boolean
        Public Property FetchUnreadOnly As Boolean
        Public Property MsgReceiptRequested As Boolean
        Public Property MsgSubject As String = ""
        Public Property MsgNoteText As String = ""

        ''' <summary>The folder Send writes to.</summary>
        Public Shared ReadOnly Property OutboxFolder As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Outbox")
            End Get
        End Property

        ''' <summary>Starts a new, empty message.</summary>
        Public Sub Compose()
            _att.Clear() : _index = 0
            MsgSubject = "" : MsgNoteText = "" : MsgReceiptRequested = False
        End Sub

        Public ReadOnly Property AttachmentCount As Integer
            Get
                Return _att.Count
            End Get
        End Property
        ''' <summary>Selects the attachment the Attachment* properties work on; index = AttachmentCount adds one.</summary>
        Public Property AttachmentIndex As Integer
            Get
                Return _index
            End Get
            Set(value As Integer)
                If value < 0 OrElse value > _att.Count Then Throw New ArgumentOutOfRangeException(NameOf(AttachmentIndex))
                If value = _att.Count Then _att.Add(New Attachment())
                _index = value
            End Set
        End Property
        Private ReadOnly Property Current As Attachment
            Get
                If _att.Count = 0 Then AttachmentIndex = 0
                Return _att(_index)
            End Get
        End Property
        Public Property AttachmentPathName As String
            Get
                Return Current.PathName
            End Get
            Set(value As String)
                Current.PathName = value
            End Set
        End Property
        Public Property AttachmentName As String
            Get
                Return Current.Name
            End Get
            Set(value As String)
                Current.Name = value
            End Set
        End Property
        Public Property AttachmentType As AttachTypeConstants
            Get
                Return Current.Type
            End Get
            Set(value As AttachTypeConstants)
                Current.Type = value
            End Set
        End Property
        ''' <summary>
        ''' Kept but never read here: Send adds each attachment that has a path as its own part
        ''' after the text, whereas MSMAPI places the attachment at this character position of
        ''' MsgNoteText.
        ''' </summary>
        Public Property AttachmentPosition As Integer

        ''' <summary>Writes the message to the outbox as an .eml file (DialogBox: the user finishes it in the mail client).
        ''' Returns the file written.</summary>
        Public Function Send(Optional DialogBox As Boolean = False) As String
            ' DialogBox is not read, so no compose window opens. MsgReceiptRequested adds no
            ' header to the file.
            If SessionID = 0 Then Throw New InvalidOperationException("No MAPI session: call SignOn first.")
            Dim boundary = "----=_Part_" & Guid.NewGuid().ToString("N")
            Dim sb As New StringBuilder()
            sb.Append("X-Unsent: 1" & vbCrLf)
            sb.Append("Date: " & DateTime.Now.ToString("ddd, dd MMM yyyy HH:mm:ss ", Globalization.CultureInfo.InvariantCulture) & DateTime.Now.ToString("zzz").Replace(":", "") & vbCrLf)
            sb.Append("Subject: " & Encoded(MsgSubject) & vbCrLf)
            sb.Append("MIME-Version: 1.0" & vbCrLf)
            sb.Append("Content-Type: multipart/mixed; boundary=""" & boundary & """" & vbCrLf & vbCrLf)
            sb.Append("--" & boundary & vbCrLf & "Content-Type: text/plain; charset=utf-8" & vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf)
            sb.Append(Base64(Encoding.UTF8.GetBytes(MsgNoteText)))
            ' AttachmentType is not read: every file goes out as plain octet-stream bytes, the OLE
            ' types included.
            For Each a In _att.Where(Function(x) x.PathName <> "")
                Dim name = Path.GetFileName(If(a.Name <> "", a.Name, a.PathName).Replace("\"c, "/"c))
                sb.Append("--" & boundary & vbCrLf & "Content-Type: application/octet-stream; name=""" & Encoded(name) & """" & vbCrLf)
                sb.Append("Content-Transfer-Encoding: base64" & vbCrLf & "Content-Disposition: attachment; filename=""" & Encoded(name) & """" & vbCrLf & vbCrLf)
                sb.Append(Base64(File.ReadAllBytes(a.PathName)))
            Next
            sb.Append("--" & boundary & "--" & vbCrLf)
            Directory.CreateDirectory(OutboxFolder)
            Dim baseName = DateTime.Now.ToString("yyyyMMdd-HHmmss-fff") & " " & String.Concat(MsgSubject.Where(Function(c) Not Path.GetInvalidFileNameChars().Contains(c) AndAlso c <> "\"c))
            Dim target = Path.Combine(OutboxFolder, baseName.Trim() & ".eml")
            File.WriteAllText(target, sb.ToString(), New UTF8Encoding(False))
            Return target
        End Function

        Private Shared Function Base64(data As Byte()) As String
            Return Convert.ToBase64String(data, Base64FormattingOptions.InsertLineBreaks) & vbCrLf
        End Function
        ' RFC 2047 for non-ASCII header text.
        Private Shared Function Encoded(s As String) As String
            If s.All(Function(c) AscW(c) < 128) Then Return s
            Return "=?utf-8?B?" & Convert.ToBase64String(Encoding.UTF8.GetBytes(s)) & "?="
        End Function
    End Class

End Namespace
