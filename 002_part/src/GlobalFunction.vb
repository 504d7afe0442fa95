' Shared helpers that turn form text into SQL literal fragments, turn database values that may be
' DBNull into display strings, attach client-side onclick script to web controls, hash a password
' string to hex, and move a pair of paging textboxes. Each method works only on its arguments, and
' no state is shared between them.
Imports System.Web.Security
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Text
Imports System.Security.Cryptography

Public Class GlobalFunction


#Region "Common Function"
    ''' <summary>
    ''' Wraps the text in single quotes and doubles each embedded quote, so O'Neil becomes
    ''' 'O''Neil', ready to be spliced into SQL text.
    ''' </summary>
    Public Shared Function RepStr(ByRef sSql As String) As String
        RepStr = "'" & Replace(sSql, "'", "''") & "'"
    End Function

    ''' <summary>
    ''' Empty input returns "0" because the numeric 0 is converted to a string; otherwise thousand
    ''' separators are stripped, so "1,234.50" gives "1234.50".
    ''' </summary>
    Public Shared Function RepCur(ByRef sSql As String) As String
        If sSql = "" Then
            RepCur = 0
        Else
            RepCur = Replace(sSql, ",", "")
        End If
    End Function

    ''' <summary>
    ''' Unlike RepStr, this adds no surrounding quotes; it trims, doubles quotes and removes every
    ''' percent sign, so " 50%o'k " gives "50o''k".
    ''' </summary>
    Public Shared Function RepStrS(ByVal sSql As String) As String
        sSql = Trim(sSql)
        sSql = Replace(sSql, "'", "''")
        sSql = Replace(sSql, "%", "")

        RepStrS = sSql
    End Function
    ''' <summary>
    ''' Empty text yields the unquoted literal null; otherwise CDate parses the text under the
    ''' current culture and a quoted yyyy-MM-dd date is returned.
    ''' </summary>
    Public Shared Function RepDate(ByRef sSql As String) As String
        If sSql = "" Then
            RepDate = "null"
        Else
            RepDate = "'" & CDate(sSql).ToString("yyyy-MM-dd") & "'"
        End If
    End Function

    ''' <summary>
    ''' DBNull maps to an empty string and any other value is converted to String; the NoNull
    ''' functions below follow the same pattern and differ only in their format.
    ''' </summary>
    Public Shared Function NoNullStr(ByRef sSql As Object) As String
        If IsDBNull(sSql) = True Then
            NoNullStr = ""
        Else
            NoNullStr = sSql
        End If
    End Function
    Public Shared Function NoNullDate(ByRef sSql As Object) As String
        If IsDBNull(sSql) = True Then
            NoNullDate = ""
        Else
            ' Dates are shown day first, for example 05-03-2020.
            NoNullDate = Format(CDate(sSql), "dd-MM-yyyy")
        End If
    End Function

    Public Shared Function NoNullCur(ByRef sSql As Object) As String
        If IsDBNull(sSql) = True Then
            NoNullCur = ""
        Else
            ' Groups thousands and keeps two decimals, so 1234.5 gives "1,234.50".
            NoNullCur = Format(sSql, "#,##0.00")
        End If
    End Function

    Public Shared Function NoNullNum(ByRef sSql As Object) As String
        If IsDBNull(sSql) = True Then
            NoNullNum = ""
        Else
            NoNullNum = Format(sSql, "0")
        End If
    End Function

    Class Utilities
        ''' <summary>
        ''' Returning the confirm result lets the click go ahead only when the user answers OK.
        ''' </summary>
        Public Shared Sub CreateConfirmBox(ByRef btn As Button, ByVal strMessage As String)
            btn.Attributes.Add("onclick", "return confirm('" & strMessage & "');")
        End Sub
    End Class

    Public Shared Sub Opennewwindow(ByVal Opener As WebControl, ByVal PagePath As String)
        Dim js As String = "window.open('" & PagePath & "')"
        Opener.Attributes.Add("Onclick", js)
    End Sub

    ''' <summary>
    ''' Encodes the text with the system default code page, MD5-hashes it, and writes each of the 16
    ''' bytes as two lowercase hex digits, giving a 32-character string.
    ''' </summary>
    Public Shared Function getPassword(ByVal sPassword As String) As String
        Dim b As Byte()
        Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()
        b = md5.ComputeHash(System.Text.Encoding.Default.GetBytes(sPassword))
        Dim strB As New System.Text.StringBuilder()
        Dim i As Integer
        For i = 0 To b.Length - 1
            strB.Append(b(i).ToString("x2"))
        Next
        Return strB.ToString()

    End Function

    ''' <summary>
    ''' Moves a From/To row window of size CurrentControlValue within MaxPOS rows: "1" goes to the
    ''' first window, "2" to the previous one, "3" to the next one and "4" to the last one.
    ''' </summary>
    Public Shared Function PageControlFunct(ByRef PageControlFrom As TextBox, ByRef PageControlTo As TextBox, ByVal CurrentControlValue As Integer, ByVal MaxPOS As Integer, ByVal ButtonFunct As String) As Boolean
        Select Case ButtonFunct
            Case "1"
                PageControlFrom.Text = 0
                PageControlTo.Text = CurrentControlValue

            ' If From drops below 0, the window snaps back to the first one; for example, with
            ' size 10, From 5 becomes -5 and is reset to 0..10.
            Case "2"
                PageControlFrom.Text = CInt(PageControlFrom.Text) - CurrentControlValue
                PageControlTo.Text = CInt(PageControlTo.Text) - CurrentControlValue
                If CInt(PageControlFrom.Text) < 0 Then
                    PageControlFrom.Text = 0
                    PageControlTo.Text = CurrentControlValue
                End If

            ' The step is undone when the new From reaches MaxPOS; with size 10 and MaxPOS 25,
            ' From 20 would become 30, so it stays at 20.
            Case "3"
                PageControlFrom.Text = CInt(PageControlFrom.Text) + CurrentControlValue
                PageControlTo.Text = CInt(PageControlTo.Text) + CurrentControlValue
                If CInt(PageControlFrom.Text) >= MaxPOS Then
                    PageControlFrom.Text = CInt(PageControlFrom.Text) - CurrentControlValue
                    PageControlTo.Text = CInt(PageControlTo.Text) - CurrentControlValue
                End If

            ' Steps forward until From reaches MaxPOS, then steps back once; with size 10 and
            ' MaxPOS 25, From goes 0, 10, 20, 30 and ends at 20.
            Case "4"
                While CInt(PageControlFrom.Text) < MaxPOS
                    PageControlFrom.Text = CInt(PageControlFrom.Text) + CurrentControlValue
                    PageControlTo.Text = CInt(PageControlTo.Text) + CurrentControlValue
                End While

                PageControlFrom.Text = CInt(PageControlFrom.Text) - CurrentControlValue
                PageControlTo.Text = CInt(PageControlTo.Text) - CurrentControlValue
                If CInt(PageControlFrom.Text) < 0 Then
                    PageControlFrom.Text = 0
                    PageControlTo.Text = CurrentControlValue
                End If

        End Select


    End Function

#End Region


End Class
