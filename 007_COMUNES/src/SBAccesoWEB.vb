' Sends a plain HTTP GET over a raw TCP socket and turns the reply into a DataSet. ConnectSocket
' picks the first reachable address of the host. SocketSendReceive builds the request, reads until
' the server closes the connection and checks the status line. Every outcome comes back as a table
' named nomina: either one row per response line in column linea, or a single row with cod_error,
' gls_error and num_error.
Option Strict Off
Option Explicit On

Imports System
Imports System.Net
Imports System.Net.Sockets
Imports System.Text


Public Class SBAccesoWEB
	
	''' <summary>
	''' Tries each address from Dns.Resolve in order and keeps the first connected socket. With
	''' no addresses, or none that connects, it returns Nothing; a socket that fails to connect is
	''' closed and the next address is tried.
	''' </summary>
	Private Function ConnectSocket(ByVal server As String, ByVal port As Integer) As Socket
		
		Dim s As Socket = Nothing
		Dim iphe As IPHostEntry = Nothing
		
		iphe = Dns.Resolve(server)
		
		For Each ipad As IPAddress In iphe.AddressList
			
			Dim ipe As IPEndPoint = New IPEndPoint(ipad, port)
			
			Dim tempSocket As Socket = New Socket(ipe.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
			
			Try
				tempSocket.Connect(ipe)
			Catch
				tempSocket.Close()
			End Try
			
			If tempSocket.Connected Then
				s = tempSocket
				Exit For
			End If
		Next 
		Return s
	End Function 
	
	''' <summary>
	''' Failures are reported as a nomina row rather than thrown. The columns are created without a
	''' type, so the stored numbers come back as strings such as "-2" and "5006".
	''' </summary>
	Public Function SocketSendReceive(ByVal server As String, ByVal querystring As String, ByVal port As Integer) As DataSet
		
		Dim dtsRetorno As New DataSet
		Dim s As Socket = Nothing
		Try
			Dim ascii As [Encoding] = [Encoding].ASCII
			
			' querystring is placed verbatim between GET and HTTP/1.1, so it must already be a
			' valid request target with no spaces. Connection: Close makes the server end the
			' stream after the reply, which is what lets the receive loop finish. ASCII encoding
			' turns any non-ASCII character into a question mark.
			Dim strrequest As String = "GET " & querystring & " HTTP/1.1" & ControlChars.CrLf & "Host: " & server & ControlChars.Cr & ControlChars.Lf & "Connection: Close" & ControlChars.Cr & ControlChars.Lf & ControlChars.Cr & ControlChars.Lf
			
			Dim ByteGet() As [Byte] = ascii.GetBytes(strrequest)
			
			Dim RecvBytes(255) As [Byte]
			Dim strretorno As [String] = ""
			
			Dim bytes As [Int32]
			
			' If name resolution throws inside ConnectSocket, the Catch block reports it with
			' num_error 5006 and the exception text.
			s = ConnectSocket(server, port)
			If s Is Nothing Then
				
				dtsRetorno.Tables.Add(New DataTable("nomina"))
				dtsRetorno.Tables("nomina").Columns.Add(New DataColumn("cod_error"))
				dtsRetorno.Tables("nomina").Columns.Add(New DataColumn("gls_error"))
				dtsRetorno.Tables("nomina").Columns.Add(New DataColumn("num_error"))
				
				dtsRetorno.Tables("nomina").Rows.Add(dtsRetorno.Tables("nomina").NewRow)
				
				dtsRetorno.Tables("nomina").Rows(0)("cod_error") = -2
				dtsRetorno.Tables("nomina").Rows(0)("gls_error") = "No se pudo conectar via WEB a la pagina para marcar el archivo subido. Error desconocido."
				dtsRetorno.Tables("nomina").Rows(0)("num_error") = 5006
				
				Return dtsRetorno
			End If
			
			s.Send(ByteGet, ByteGet.Length, SocketFlags.None)
			Dim arrLineas() As String
			
			Do
				
				' Reads in chunks of up to 256 bytes until Receive returns 0. For example, a
				' 600-byte reply arrives as 256, 256 and 88 bytes, and the following 0 ends the
				' loop.
				bytes = s.Receive(RecvBytes, RecvBytes.Length, SocketFlags.None)
				strretorno = strretorno & Encoding.ASCII.GetString(RecvBytes, 0, bytes)
				
			Loop While bytes > 0
			' Splitting on carriage return alone leaves each line after the first starting with a
			' line feed. Element 0 is the status line, such as HTTP/1.1 200 OK.
			arrLineas = strretorno.Split(Microsoft.VisualBasic.ControlChars.Cr)
			
			' A status line like HTTP/1.1 404 Not Found contains no 200, so IndexOf gives -1 and
			' the 5007 row quotes that line.
			If arrLineas(0).IndexOf("200") < 0 Then
				dtsRetorno.Tables.Add(New DataTable("nomina"))
				dtsRetorno.Tables("nomina").Columns.Add(New DataColumn("cod_error"))
				dtsRetorno.Tables("nomina").Columns.Add(New DataColumn("gls_error"))
				dtsRetorno.Tables("nomina").Columns.Add(New DataColumn("num_error"))
				
				dtsRetorno.Tables("nomina").Rows.Add(dtsRetorno.Tables("nomina").NewRow)
				
				dtsRetorno.Tables("nomina").Rows(0)("cod_error") = -2
				dtsRetorno.Tables("nomina").Rows(0)("gls_error") = "Respuesta de Error del servidor WEB para marcar el archivo subido. Respondio: " & arrLineas(0)
				dtsRetorno.Tables("nomina").Rows(0)("num_error") = 5007
				
				Return dtsRetorno
			End If
			dtsRetorno.Tables.Add(New DataTable("nomina"))
			dtsRetorno.Tables("nomina").Columns.Add(New DataColumn("linea"))
			Dim intPos As Integer
			' Headers, the blank separator and the body all become rows. The table starts empty,
			' so row index intPos matches array index intPos.
			For intPos = 0 To arrLineas.Length - 1
				
				dtsRetorno.Tables("nomina").Rows.Add(dtsRetorno.Tables("nomina").NewRow)
				dtsRetorno.Tables("nomina").Rows(intPos)("linea") = arrLineas(intPos)
			Next 
			
			Return dtsRetorno
		Catch ex As Exception
			
			dtsRetorno.Tables.Add(New DataTable("nomina"))
			dtsRetorno.Tables("nomina").Columns.Add(New DataColumn("cod_error"))
			dtsRetorno.Tables("nomina").Columns.Add(New DataColumn("gls_error"))
			dtsRetorno.Tables("nomina").Columns.Add(New DataColumn("num_error"))
			
			dtsRetorno.Tables("nomina").Rows.Add(dtsRetorno.Tables("nomina").NewRow)
			
			dtsRetorno.Tables("nomina").Rows(0)("cod_error") = -2
			dtsRetorno.Tables("nomina").Rows(0)("gls_error") = "No se pudo conectar via WEB a la pagina para marcar el archivo subido." & ex.Message
			dtsRetorno.Tables("nomina").Rows(0)("num_error") = 5006
			
			Return dtsRetorno
		Finally
			' Runs on every return path, including the early error returns, so the socket opened
			' by ConnectSocket is closed.
			If Not s Is Nothing Then s.Close()
		End Try
		
	End Function 
	Public Sub New()
		MyBase.New()
	End Sub 
End Class 
