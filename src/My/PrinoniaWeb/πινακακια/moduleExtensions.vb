' Formats numbers and dates as text for building SQL strings, turns loosely typed values into
' Date, Boolean, Double, String or Guid with a fallback, and runs SQL text against SQL Server to
' return a scalar, a DataTable or a typed value. Each database helper builds its own
' SqlConnection, from My.Settings.Adam2ConnectionString unless a connection string is passed, and
' runs one command. In Finally it closes the connection and clears that connection's pool, so
' calls share no open connection. Each function wraps its work in Try/Catch and returns a default
' (Nothing, "", 0 or the caller's fallback) instead of throwing, so a caller cannot tell a failure
' from a real default. One function only assembles a T-SQL batch for printing a document; a caller
' runs it.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Web
Imports DevExpress.Web

Namespace My.PrinoniaWeb.πινακακια
    Module mdl_πινακακια

#Region "CONVERT Χρήστη"
        ''' <summary>
        ''' Rounds Num to Δεκαδικά places, writes it with Υποδιαστολή as the separator and exactly
        ''' Δεκαδικά fraction digits, then right-aligns it in Μήκος characters, padding on the left
        ''' with spaces. A Μήκος of 0 means the natural length. Dots in the input become commas
        ''' before CDec, so parsing relies on a culture whose decimal separator is a comma. Example
        ''' under such a culture: Num 3.456, Δεκαδικά 2, Μήκος 8, "." gives "3,46" from rounding,
        ''' then "3.46", then "    3.46".
        ''' </summary>
        Function γιαSQLΑριθμο(ByVal Num As Object, Δεκαδικά As Integer, Μήκος As Integer, Υποδιαστολή As String) As String

            Try
                Dim ΑυτόματοΜήκος As Boolean = False
                If Μήκος = 0 Then ΑυτόματοΜήκος = True
                ''αν ΑυτόματοΜήκος κρατάει σε Μήκος το μήκος του αριθμού με τις υποδιαστολές '
                ''δλδ το μήκος που χρειάζεται ο αριθμός.'

                Dim αριθμός As Decimal = CDec(Num.ToString.Replace(".", ","))
                αριθμός = Math.Round(αριθμός, Δεκαδικά)
                Dim wr As String = αριθμός.ToString
                ''ΥΠΟΛΟΓΙΣΜΟΣ ΕΝΟΣ ΜΗΚΟΥΣ ΑΡΙΘΜΟΥ ΓΙΑ ΒΑΛΕΙ ΤΑ ΚΕΝΑ'
                If (InStr(wr, ".", CompareMethod.Binary) = 0 And InStr(wr, ",", CompareMethod.Binary) = 0) Then
                    wr = wr & ",00"
                End If
                If Υποδιαστολή = "," Then
                    wr = Replace(wr, ".", ",")
                Else
                    wr = Replace(wr, ",", ".")
                End If
                ' Pads or cuts the text so it ends with exactly Δεκαδικά digits after the
                ' separator, before any width is applied. Example: Δεκαδικά 2 and "12,5" give
                ' ΘέσηΥποδιαστολής 3, and Left(..., 5) yields "12,50".
                Dim ΘέσηΥποδιαστολής As Integer = InStr(wr, Υποδιαστολή, CompareMethod.Binary)
                If wr.Length - ΘέσηΥποδιαστολής <> Δεκαδικά Then
                    wr = wr & "0000000000000000000"
                    wr = Left(wr, ΘέσηΥποδιαστολής + Δεκαδικά)
                    ' When Δεκαδικά is 0 the cut leaves the separator as the last character, and
                    ' it is dropped. Example: 5 becomes "5,00", then Left gives "5,", then "5".
                    If Right(wr, 1) = "." Then wr = wr.Replace(".", "")
                    If Right(wr, 1) = "," Then wr = wr.Replace(",", "")
                End If
                If (ΑυτόματοΜήκος) Then Μήκος = wr.Length
                ' Right keeps only the last Μήκος characters, so a longer number loses its leading
                ' digits. Example: "12345.00" with Μήκος 6 gives "345.00".
                wr = Right(Space(Μήκος) & wr, Μήκος)
                Return (wr)

            Catch ex As Exception
                ' Any failure, such as Num being Nothing or non-numeric text, yields "0"
                ' right-aligned to Μήκος. With Μήκος 0 or 1 the result is just "0".
                Return (Space(Math.Max(Μήκος - 1, 0)) & "0")
            End Try
        End Function

#End Region

#Region "Β1"


        ''' <summary>
        ''' Produces the text of a SQL Server CONVERT expression, not a value. Month and day are
        ''' zero-padded to two digits and the time of day is dropped. Example: month 3, day 5 become
        ''' '03' and '05' inside the quoted literal.
        ''' </summary>
        Function γιαSQLημερομηνια(ByVal Ημερομηνία As Date) As String
            Try

                Dim wrΕ As String = System.Convert.ToString(Year(Ημερομηνία))
                Dim wrΜ As String = Right("0" & (System.Convert.ToString(Month(Ημερομηνία))), 2)
                Dim wrΗ As String = Right("0" & (System.Convert.ToString(Day(Ημερομηνία))), 2)

                Return "CONVERT(DATETIME, '" & wrΕ & "-" & wrΜ & "-" & wrΗ & "', 102)"
            Catch ex As Exception
                Return ("Error Convert Date To String")
            End Try
        End Function

        ''' <summary>
        ''' Same output built from separate parts. The numbers are not range-checked, so a month of
        ''' 13 is written as '13' and SQL Server decides whether it is valid.
        ''' </summary>
        Public Function γιαSQLημερομηνια(ByVal ετοσ As Integer, ByVal μηνας As Integer, ByVal ημερα As Integer) As String


            Try
                Dim wrΕ As String = System.Convert.ToString(ετοσ)
                Dim wrΜ As String = Right("0" & System.Convert.ToString(μηνας), 2)
                Dim wrΗ As String = Right("0" & System.Convert.ToString(ημερα), 2)
                Return "CONVERT(DATETIME, '" & wrΕ & "-" & wrΜ & "-" & wrΗ & "', 102)"

            Catch ex As Exception
                Return ("Error Convert Date To String")
            End Try
        End Function

        ''' <summary>
        ''' CDate accepts a Date or text that the current culture can parse. DBNull.Value or
        ''' unparsable text returns the caller's fallback date.
        ''' </summary>
        Public Function φερεΗμερομηνια(ByVal ημερομηνια As Object, ByVal σεΠεριπτωσηλαθους As Date) As Date
            Try
                Return CDate(ημερομηνια)
            Catch ex As Exception
                Return σεΠεριπτωσηλαθους
            End Try
        End Function


        ''' <summary>
        ''' CBool accepts Booleans, numbers (non-zero is True) and text such as "True" or numeric
        ''' text. DBNull.Value or other text returns the fallback, which is False by default.
        ''' </summary>
        Public Function φερεBoolean(ByVal αντικειμενο As Object, Optional σεΠεριπτωσηλαθος As Boolean = False) As Boolean
            Try
                Return CBool(αντικειμενο)

            Catch ex As Exception
                Return σεΠεριπτωσηλαθος
            End Try
        End Function

        ''' <summary>
        ''' Parses a number whether it uses '.' or ',' as the separator. Both are turned into the
        ''' Greek decimal separator. If one is present, the integer and fraction parts are parsed by
        ''' recursive calls and joined by dividing the fraction by 10 to the power of its digit
        ''' count. Example: "-12.5" becomes "-12,5", with separator position 4, integer -12,
        ''' fraction 5 and one digit, so the result is -12 - 0.5 = -12.5.
        ''' </summary>
        Public Function φερεΑριθμό(ByVal αριθμος As Object, Optional σεΠεριπτωσηλαθος As Double = 0) As Double

            ' The Greek culture's decimal separator is a comma, so the text this method builds
            ' uses a comma no matter what culture the request runs under.
            Dim decimalSeparator As String = New CultureInfo("el", False).NumberFormat.NumberDecimalSeparator

            Try
                ' A Nothing input is swapped for the fallback's own text, so it parses back to the
                ' fallback value.
                If (IsNothing(αριθμος)) Then
                    αριθμος = σεΠεριπτωσηλαθος
                End If
                αριθμος = αριθμος.ToString.Replace(".", decimalSeparator)
                αριθμος = αριθμος.ToString.Replace(",", decimalSeparator)
            Catch ex As Exception
                αριθμος = σεΠεριπτωσηλαθος
            End Try
            Dim inStrPositionSeparator As Integer = 0
            Try
                inStrPositionSeparator = InStr(αριθμος.ToString, decimalSeparator)
                Dim returnValue As Double = 0
                ' With no separator, the text goes straight to CDbl under the current culture.
                If inStrPositionSeparator = 0 Then
                    returnValue = CDbl(αριθμος)
                Else
                    Dim rhzaValue As Double = 0
                    Dim dekadikoValue As Double = 0
                    rhzaValue = φερεΑριθμό(Left(αριθμος, inStrPositionSeparator - 1), 0)
                    dekadikoValue = φερεΑριθμό(Mid(αριθμος, inStrPositionSeparator + 1), 0)
                    ' The power counts every character after the separator, leading zeros
                    ' included, while the recursive parse drops them. Example: "3,05" gives
                    ' fraction 5 and power 2, so 3 + 5/100 = 3.05.
                    Dim dynami As Integer = αριθμος.ToString.Length - inStrPositionSeparator
                    ' The sign is read from the text, not from rhzaValue, because "-0,5" parses
                    ' its integer part to 0 and would lose the minus. Here it gives 0 - 5/10 =
                    ' -0.5.
                    If αριθμος.ToString.Trim.StartsWith("-") Then
                        returnValue = rhzaValue - dekadikoValue / Math.Pow(10, dynami)
                    Else
                        returnValue = rhzaValue + dekadikoValue / Math.Pow(10, dynami)
                    End If

                End If
                Return returnValue
            Catch ex As Exception
                Return σεΠεριπτωσηλαθος
            End Try

        End Function

        ''' <summary>
        ''' A Nothing argument throws on ToString and returns the fallback. DBNull.Value returns an
        ''' empty string, not the fallback.
        ''' </summary>
        Public Function φερεΚειμενο(ByVal obj As Object, Optional σεΠεριπτωσηλαθος As String = "") As String
            Try
                Return obj.ToString()

            Catch ex As Exception
                Return σεΠεριπτωσηλαθος
            End Try
        End Function


        ''' <summary>
        ''' A failed cast to Guid returns the fallback. Since Nothing for a Guid parameter is
        ''' Guid.Empty, Guid.Empty is the default.
        ''' </summary>
        Public Function φερεGUID(ByVal _guid As Object, Optional σεΠεριπτωσηλαθος As Guid = Nothing) As Guid
            Try

                Return CType(_guid, Guid)

            Catch ex As Exception
                Return σεΠεριπτωσηλαθος
            End Try
        End Function


        ''' <summary>
        ''' Runs sq on the default connection and returns the first column of the first row. The
        ''' result is Nothing when there are no rows or on any error, and DBNull.Value when that
        ''' column is NULL.
        ''' </summary>
        Public Function εκτελεσε_scalar_αποSQL(ByVal sq As String) As Object
            Dim cn As New SqlConnection()
            Dim cmd As New SqlCommand()
            Try
                cn.ConnectionString = My.Settings.Adam2ConnectionString
                cmd.CommandType = CommandType.Text
                cmd.CommandText = sq
                cmd.Connection = cn
                If cn.State = ConnectionState.Closed Then cn.Open()

                Return cmd.ExecuteScalar()

            Catch ex As Exception
                Return Nothing
            Finally
                cn.Close()
                ' Clearing the pool after Close throws away pooled connections for this connection
                ' string, so the next call opens a new physical connection.
                SqlConnection.ClearPool(cn)
                cmd.Dispose()
            End Try
        End Function


        ''' <summary>
        ''' Runs sq through a SqlDataAdapter into a DataSet table named "tbl" and returns that
        ''' table. The connection comes from constr when it is not empty, else from the default
        ''' setting. Any error returns Nothing.
        ''' </summary>
        Public Function φερε_αποSQL_σεDataTable(ByVal sq As String, Optional constr As String = "") As DataTable
            Dim ds As New DataSet()
            Dim cn As SqlConnection = Nothing
            Dim da As SqlDataAdapter = Nothing
            Dim dt As New DataTable

            Dim table As String = "tbl"
            Try

                If constr = "" Then
                    cn = New SqlConnection(My.Settings.Adam2ConnectionString)
                Else
                    cn = New SqlConnection(constr)
                End If

                ' The connection is opened here, so Fill leaves it open; it is closed only by the
                ' Dispose in Finally.
                If (cn.State <> ConnectionState.Open) Then cn.Open()

                da = New SqlDataAdapter(sq, cn)
                Dim cb As New SqlCommandBuilder(da)
                ds = New DataSet()

                da.Fill(ds, table)

                dt = ds.Tables(table)

                Return dt
            Catch ex As Exception
                Return Nothing
            Finally
                If Not IsNothing(ds) Then ds.Dispose()
                If Not IsNothing(cn) Then cn.Dispose()
                If Not IsNothing(da) Then da.Dispose()
                If Not IsNothing(dt) Then dt.Dispose()

            End Try
        End Function


        ''' <summary>
        ''' Only builds the T-SQL text. It declares the document id and the form caption, then looks
        ''' up the document's counterparty and its related receipt or payment document. Next it
        ''' computes two balances for that counterparty over non-cancelled documents: a previous
        ''' balance that excludes this document and the related one, and a new balance that includes
        ''' them. Last, it selects one row per item line of the document, ordered by Σειρά, with the
        ''' company header fields from AppParams.
        ''' </summary>
        Public Function φερεSQL_ΠαραστατικαΓιαΕκτυπωση(ByVal ΠαραστατικόGUID As Guid, ByVal ΛεκτικόΕντύπου As String) As String
            Try

                ' Each balance row adds (Χρέωση - Πίστωση) of the document type times the sum of
                ' the absolute item and money values. A type with Χρέωση 1 and Πίστωση 0 adds 100
                ' for a value of 100, and the reverse subtracts 100. The caption has its single
                ' quotes doubled so it stays inside its quoted literal, e.g. a'b becomes a''b.
                Return String.Format(
"





        /*υποχρεωτικές δηλώσεις:*/
        declare @ΠαραστατικόGUID as uniqueidentifier set @ΠαραστατικόGUID = '{0}'
        declare @ΛεκτικόΕντύπου  as nvarchar(max)    set @ΛεκτικόΕντύπου  = '{1}'
        /*τέλος υποχρεωτικών δηλώσεων*/





        declare @ΣυναλλασσόμενοςGUID as uniqueidentifier set @ΣυναλλασσόμενοςGUID = (Select top 1 isnull(ΣυναλλασσόμενοςGUID,'00000000-0000-0000-0000-000000000000') 
        																				from 
        																					Παραστατικά 
        																				where 
        																					id  = @ΠαραστατικόGUID)
        declare @SxetGUID as uniqueidentifier set @SxetGUID = (
        														Select top 1 isnull(ΣχετικήΕίσπραξηΠληρωμήΠαρGUID,'00000000-0000-0000-0000-000000000000') 
        														from 
        															Παραστατικά 
        														where 
        															id  = @ΠαραστατικόGUID
        														)
        declare @ΠροηγούμενοΥπόλοιπο as decimal(18,2) set @ΠροηγούμενοΥπόλοιπο = 
        			( SELECT 
        				isnull(sum(  
        				  (isnull(ΠαραστατικάΠαράμετροιΕπιρεάζουν.ΣυναλλασΧρέωση,0) - isnull(ΠαραστατικάΠαράμετροιΕπιρεάζουν.ΣυναλλασΠίστωση,0))
        				* (abs(isnull(Παραστατικά.ΑξίαΚίνησηςΕιδών,0)) + abs(isnull(Παραστατικά.ΑξίαΚίνησηςΧρηματ,0)))),0) as ΠροηγούμενοΥπόλοιπο

        			FROM 
        				ΠαραστατικάΠαράμετροι 
        			INNER JOIN
        				ΠαραστατικάΠαράμετροιΕπιρεάζουν ON ΠαραστατικάΠαράμετροι.ΕπιρεάζειGUID = ΠαραστατικάΠαράμετροιΕπιρεάζουν.id 
        			INNER JOIN
        				Παραστατικά ON ΠαραστατικάΠαράμετροι.id = Παραστατικά.ΚωδικόςΠαραστατικούGUID
        			where
        				ISNULL(Παραστατικά.ΕίναιΑκυρωμένο,0) = 0
        				and Παραστατικά.id  <> isnull(@ΠαραστατικόGUID,'00000000-0000-0000-0000-000000000000')
        				and Παραστατικά.id  <> isnull(@SxetGUID,'00000000-0000-0000-0000-000000000000')
        				and ΣυναλλασσόμενοςGUID = @ΣυναλλασσόμενοςGUID 
        			)




        declare @ΝέοΥπόλοιπο as decimal(18,2) set @ΝέοΥπόλοιπο = 
        			( SELECT 
        				isnull(sum(  
        				  (isnull(ΠαραστατικάΠαράμετροιΕπιρεάζουν.ΣυναλλασΧρέωση,0) - isnull(ΠαραστατικάΠαράμετροιΕπιρεάζουν.ΣυναλλασΠίστωση,0))
        				* (abs(isnull(Παραστατικά.ΑξίαΚίνησηςΕιδών,0)) + abs(isnull(Παραστατικά.ΑξίαΚίνησηςΧρηματ,0)))),0) as ΠροηγούμενοΥπόλοιπο

        			FROM 
        				ΠαραστατικάΠαράμετροι 
        			INNER JOIN
        				ΠαραστατικάΠαράμετροιΕπιρεάζουν ON ΠαραστατικάΠαράμετροι.ΕπιρεάζειGUID = ΠαραστατικάΠαράμετροιΕπιρεάζουν.id 
        			INNER JOIN
        				Παραστατικά ON ΠαραστατικάΠαράμετροι.id = Παραστατικά.ΚωδικόςΠαραστατικούGUID
        			where
        				ISNULL(Παραστατικά.ΕίναιΑκυρωμένο,0) = 0
        				and ΣυναλλασσόμενοςGUID = @ΣυναλλασσόμενοςGUID 

        			)








        SELECT        @ΛεκτικόΕντύπου AS ΛεκτικόΕντύπου,  ΚινήσειςΕιδών.Σειρά, Συναλλασσόμενοι.Κωδικός AS ΚωδικόςΣυναλλασσόμενου, Συναλλασσόμενοι.Επωνυμία, Συναλλασσόμενοι.Διεύθυνση, Συναλλασσόμενοι.Επάγγελμα, 
                                 Συναλλασσόμενοι.Πόλη, Συναλλασσόμενοι.Τηλέφωνο, Συναλλασσόμενοι.ΑΦΜ, Συναλλασσόμενοι.ΔΟΥ, Παραστατικά.ΔιεύθυνσηΠαράδοσης, ΠαραστατικάΠαράμετροι.Περιγραφή AS ΠεριγραφήΠαραστατικού, Παραστατικά.Παραστατικό, 
                                 Παραστατικά.ΗμερομηνίαΠαραστατικού, Παραστατικά.ΩραΑποστολής, ΤρόποιΠληρωμής.Περιγραφή AS ΤρόποςΠληρωμής, Είδη.Κωδικός, Είδη.Περιγραφή, ΕίδηΜονΜέτρ.Περιγραφή AS ΜονάδαΜέτρησης, ISNULL(ΚινήσειςΕιδών.Ποσότητα, 0) 
                                 AS Ποσότητα, ISNULL(ΚινήσειςΕιδών.Τιμή, 0) AS Τιμή, ISNULL(ΚινήσειςΕιδών.ΠοσοστόΕκπτωσης, 0) AS ΠοσοστόΕκπτωσης, ISNULL(ΚινήσειςΕιδών.ΑξίαΕκπτωσης, 0) AS ΑξίαΕκπτωσης, ISNULL(ΚινήσειςΕιδών.Αξία, 0) AS Αξία, 
                                 ISNULL(ΚινήσειςΕιδών.ΑξίαΦΠΑ, 0) AS ΑξίαΦΠΑ, ISNULL(ΚινήσειςΕιδών.ΤελικήΑξία, 0) AS ΤελικήΑξία, ISNULL(ΕίδηΚατΦΠΑ.Ποσοστό, 0) AS ΦΠΑΠοσοστό, ISNULL(ΚινήσειςΕιδών.Αξία, 0) + ISNULL(ΚινήσειςΕιδών.ΑξίαΕκπτωσης, 0) 
                                 AS ΑξίαΠροΈκπτωσης, @ΠροηγούμενοΥπόλοιπο AS ΠροηγούμενοΥπόλοιπο, @ΝέοΥπόλοιπο AS ΝέοΥπόλοιπο, ΕίδηΚλάσηΦΠΑ.Περιγραφή AS ΚλάσηΦΠΑΕίδους, CASE WHEN isnull(ΕίδηΚατΦΠΑ.Ποσοστό, 0) = 0 THEN isnull(ΚινήσειςΕιδών.Αξία, 
                                 0) ELSE 0 END AS ΣΦ_ΑνευΑξία, ISNULL(ΧρΚιν.Μετρητά, 0) AS Μετρητά, AppParams.Τίτλος1 AS ΕμείςΤίτλος1, AppParams.Τίτλος2 AS ΕμείςΤίτλος2, AppParams.Διεύθυνση1 AS ΕμείςΔιεύθυνση1, 
                                 AppParams.Διεύθυνση2 AS ΕμείςΔιεύθυνση2, AppParams.ΤΚ AS ΕμείςΤΚ, AppParams.Πόλη AS ΕμείςΠόλη, AppParams.Περιοχή AS ΕμείςΠεριοχή, AppParams.ΔΟΥ AS ΕμείςΔΟΥ, AppParams.ΑΦΜ AS ΕμείςΑΦΜ, 
                                 AppParams.Τηλέφωνο AS ΕμείςΤηλέφωνο, Παραστατικά.Παρατήρηση, Παραστατικά.ΣκοπόςΔιακίνησης, Αυτοκίνητα.ΑρΚυκλοφορίας AS ΜεταφοράΜε, ΚινήσειςΕιδών.Σχόλιο, Παραστατικά.ΕίναιΑκυρωμένο, 
                                 Παραστατικά.ΗμερομηνίαΑκυρωτικού, Παραστατικά.ΑκυρωτικόΠαραστατικό, Παραστατικά.Αιτιολογία, '0' AS blabla, Παραστατικά.Σχετικά, ΚινήσειςΕιδών.ΠαραστατικόGUID, Παραστατικά.Επιβαρύνσεις, Παραστατικά.Κρατήσεις, 
                                 Παραστατικά.Πληρωτέο, AppParams.Logo, AppParams.Τράπεζες, ΚινήσειςΕιδών.ΚωδικόςΕίδους, ΚινήσειςΕιδών.ΠεριγραφήΕίδους, ΚινήσειςΕιδών.ΠοσότηταΜονάδαΜέτρησης, ΚινήσειςΕιδών.ΠεριγραφήΜονΜέτρησης, 
                                 ΚινήσειςΕιδών.ΑναλογίαΜονΜέτρησης, ΚινήσειςΕιδών.ΣυνΚαθαρόΒάροςΚιβωτίου, ΚινήσειςΕιδών.ΣυνΜικτόΒάροςΚιβωτίου, ΚινήσειςΕιδών.ΜονΜέτρησηςΒασική, ΚινήσειςΕιδών.ΣυνΚαθαρόΒάρος, ΚινήσειςΕιδών.ΣυνΜικτόΒάρος, 
                                 ΑΑΔΕ_SendInvoicesLogs.InvoiceMark, ΑΑΔΕ_SendInvoicesLogs.cancellationMark
        FROM            ΑΑΔΕ_SendInvoicesLogs RIGHT OUTER JOIN
                                 Παραστατικά INNER JOIN
                                 ΚινήσειςΕιδών ON Παραστατικά.id = ΚινήσειςΕιδών.ΠαραστατικόGUID INNER JOIN
                                 Συναλλασσόμενοι ON Παραστατικά.ΣυναλλασσόμενοςGUID = Συναλλασσόμενοι.id INNER JOIN
                                 Είδη ON ΚινήσειςΕιδών.ΕίδουςGUID = Είδη.id INNER JOIN
                                 ΠαραστατικάΠαράμετροι ON Παραστατικά.ΚωδικόςΠαραστατικούGUID = ΠαραστατικάΠαράμετροι.id ON ΑΑΔΕ_SendInvoicesLogs.ΠαραστατικόGUID = ΚινήσειςΕιδών.ΠαραστατικόGUID LEFT OUTER JOIN
                                 ΕίδηΚατΦΠΑ INNER JOIN
                                 ΕίδηΚλάσηΦΠΑ ON ΕίδηΚατΦΠΑ.ΕίδηΚλάσηΦΠΑ = ΕίδηΚλάσηΦΠΑ.id ON Παραστατικά.ΚατηγορίαΦΠΑGUID = ΕίδηΚατΦΠΑ.ΣυναλΚατΦΠΑ AND Είδη.ΚλάσηΦΠΑGUID = ΕίδηΚατΦΠΑ.ΕίδηΚλάσηΦΠΑ LEFT OUTER JOIN
                                 ΕίδηΜονΜέτρ ON Είδη.ΜονάδαΜέτρησηςGUID = ΕίδηΜονΜέτρ.id LEFT OUTER JOIN
                                 ΤρόποιΠληρωμής ON Παραστατικά.ΤρόποςΠληρωμήςGUID = ΤρόποιΠληρωμής.id LEFT OUTER JOIN
                                 Αυτοκίνητα ON Παραστατικά.ΑυτοκίνητοID = Αυτοκίνητα.id LEFT OUTER JOIN
                                 ΣυναλλΥπόλοιπα ON ΣυναλλΥπόλοιπα.ΣυναλλασσόμενοςGUID = Συναλλασσόμενοι.id LEFT OUTER JOIN
                                     (SELECT        ΠαραστατικόGUID, SUM(Αξία) AS Μετρητά
                                       FROM            ΧρήματαΚινήσεις
                                       GROUP BY ΠαραστατικόGUID) AS ΧρΚιν ON ΧρΚιν.ΠαραστατικόGUID = Παραστατικά.ΣχετικήΕίσπραξηΠληρωμήΠαρGUID CROSS JOIN
                                 AppParams


        WHERE        (Παραστατικά.id = @ΠαραστατικόGUID)
        ORDER BY ΚινήσειςΕιδών.Σειρά

        ", ΠαραστατικόGUID.ToString(), Replace(ΛεκτικόΕντύπου, "'", "''"))
            Catch ex As Exception
                Return ""

            End Try
        End Function

        ''' <summary>
        ''' The scalar is converted to Double on return. No rows (Nothing) becomes 0, and a DBNull
        ''' result makes the conversion throw inside Try, so the Catch also returns 0.
        ''' </summary>
        Public Function φερε_αποSQL_σεDouble(ByVal sq As String) As Double
            Dim cn As New SqlConnection()
            Dim cmd As New SqlCommand()
            Try
                cn.ConnectionString = My.Settings.Adam2ConnectionString
                cmd.CommandType = CommandType.Text
                cmd.CommandText = sq
                cmd.Connection = cn
                If cn.State = ConnectionState.Closed Then cn.Open()
                Return cmd.ExecuteScalar()

            Catch ex As Exception
                Return Nothing
            Finally
                SqlConnection.ClearPool(cn)
                cn.Close()
                cmd.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' The scalar is converted to Boolean on return. No rows, a NULL value or any error ends as
        ''' False.
        ''' </summary>
        Public Function φερε_αποSQL_σεBoolean(ByVal sq As String) As Boolean
            Dim cn As New SqlConnection()
            Dim cmd As New SqlCommand()
            Try
                cn.ConnectionString = My.Settings.Adam2ConnectionString
                cmd.CommandType = CommandType.Text
                cmd.CommandText = sq
                cmd.Connection = cn
                If cn.State = ConnectionState.Closed Then cn.Open()
                Return cmd.ExecuteScalar()
            Catch ex As Exception
                Return Nothing
            Finally
                SqlConnection.ClearPool(cn)
                cn.Close()
                cmd.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Same as the overload above, but runs on constr when it is given instead of the default
        ''' connection string.
        ''' </summary>
        Public Function φερε_αποSQL_σεBoolean(ByVal sq As String, Optional constr As String = "") As Boolean
            Dim cn As New SqlConnection()
            Dim cmd As New SqlCommand()
            Try
                If constr = "" Then
                    cn = New SqlConnection(My.Settings.Adam2ConnectionString)
                Else
                    cn = New SqlConnection(constr)
                End If
                cmd.CommandType = CommandType.Text
                cmd.CommandText = sq
                cmd.Connection = cn
                If cn.State = ConnectionState.Closed Then cn.Open()

                Return cmd.ExecuteScalar()
            Catch ex As Exception
                Return Nothing
            Finally
                SqlConnection.ClearPool(cn)
                cn.Close()
                cmd.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' The scalar is converted to Integer on return. No rows, a NULL value or any error ends as
        ''' 0. Uses constr when it is not empty.
        ''' </summary>
        Public Function φερε_αποSQL_σεInteger(ByVal sq As String, Optional constr As String = "") As Integer

            Dim cn As New SqlConnection()
            Dim cmd As New SqlCommand()
            Try
                If constr = "" Then
                    cn = New SqlConnection(My.Settings.Adam2ConnectionString)
                Else
                    cn = New SqlConnection(constr)
                End If
                cmd.CommandType = CommandType.Text
                cmd.CommandText = sq
                cmd.Connection = cn
                If cn.State = ConnectionState.Closed Then cn.Open()
                Return cmd.ExecuteScalar()

            Catch ex As Exception
                Return Nothing
            Finally
                SqlConnection.ClearPool(cn)
                cn.Close()
                cmd.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Returns the scalar as text through CStr. A NULL value makes CStr throw, so the Catch
        ''' returns "".
        ''' </summary>
        Public Function φερε_αποSQL_σεObject(ByVal sq As String) As Object
            Dim cn As New SqlConnection()
            Dim cmd As New SqlCommand()
            Try
                cn.ConnectionString = My.Settings.Adam2ConnectionString
                cmd.CommandType = CommandType.Text
                cmd.CommandText = sq
                cmd.Connection = cn
                If cn.State = ConnectionState.Closed Then cn.Open()
                Return CStr(cmd.ExecuteScalar())

            Catch ex As Exception
                Return ""
            Finally
                SqlConnection.ClearPool(cn)
                cn.Close()
                cmd.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Same as the Object variant above, but typed as String. NULL values and errors return "".
        ''' </summary>
        Public Function φερε_αποSQL_σεString(ByVal sq As String) As String
            Dim cn As New SqlConnection()
            Dim cmd As New SqlCommand()
            Try
                cn.ConnectionString = My.Settings.Adam2ConnectionString
                cmd.CommandType = CommandType.Text
                cmd.CommandText = sq
                cmd.Connection = cn
                If cn.State = ConnectionState.Closed Then cn.Open()
                Return CStr(cmd.ExecuteScalar())
            Catch ex As Exception
                Return ""
            Finally
                SqlConnection.ClearPool(cn)
                cn.Close()
                cmd.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Returns the scalar cast to a Guid. Errors, including a NULL value that cannot be cast,
        ''' return Guid.Empty through Return Nothing.
        ''' </summary>
        Public Function φερε_αποSQL_σεGUID(ByVal sq As String) As Guid
            Dim cn As New SqlConnection()
            Dim cmd As New SqlCommand()
            Try
                cn.ConnectionString = My.Settings.Adam2ConnectionString
                cmd.CommandType = CommandType.Text
                cmd.CommandText = sq
                cmd.Connection = cn
                If cn.State = ConnectionState.Closed Then cn.Open()
                Return CType(cmd.ExecuteScalar(), Guid)

            Catch ex As Exception
                Return Nothing
            Finally
                SqlConnection.ClearPool(cn)
                cn.Close()
                cmd.Dispose()
            End Try
        End Function

#End Region

    End Module

End Namespace
