' Shows up to five locked-out Active Directory accounts in a list and unlocks the chosen one on
' every listed domain controller. On load, domain.ini supplies the display domain and the LDAP
' base, the locked accounts are read from that base, and dc.ini supplies up to three controller
' names; a timer repeats the account search. The list and the LockedUsers array are filled
' together, so a row number is also the array index of the account name that btnUnlock_Click
' passes to Unlock, which tries it on each stored controller in turn.
Imports System.DirectoryServices
Public Class Form1
    ''' <summary>
    ''' The arrays below use these as upper bounds, so LockedUsers has six slots (0 to 5) and
    ''' domainControllers four (0 to 3); the last slot of each is only ever set to Nothing.
    ''' </summary>
    Dim maxUser As Integer = 5
    Dim maxDC As Integer = 3
    Dim domain As String
    Dim domainLDAP As String

    Dim LockedUsers(maxUser) As String
    Dim domainControllers(maxDC) As String


    Private Sub btnUnlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnlock.Click
        If lstUsers.SelectedIndex = -1 Then
            MessageBox.Show("Please select a user to unlock")
        Else

            ' The list gets one row per filled slot of LockedUsers, in the same order, so the
            ' selected row number indexes the account name directly.
            Dim selectedIndex As Integer = lstUsers.SelectedIndex
            Debug.Print(LockedUsers(selectedIndex))
            Unlock(LockedUsers(selectedIndex))
        End If



    End Sub

    Function getLockedUsers()
        ' Clearing first lets each timer tick rebuild the list without duplicates; LockedUsers is
        ' not cleared but overwritten slot by slot from 0.
        lstUsers.Items.Clear()
        Try
            Using de = New DirectoryEntry("LDAP://" & domainLDAP), dsearch As New DirectorySearcher(de)
                ' lockoutTime is a FileTime count that is 0 for accounts not locked, so >=1 keeps
                ' only locked ones.
                dsearch.Filter = "(&(objectClass=User)(lockoutTime>=1))"
                dsearch.CacheResults = False
                Using sresult As SearchResultCollection = dsearch.FindAll()

                    Dim sr As Integer = 0
                    Dim lockout As DateTime
                    Dim lockoutFileTime As Long
                    For Each s As Object In sresult

                        If sr < maxUser Then
                            'does the user limit
                            LockedUsers(sr) = s.Properties("sAMAccountName")(0)

                            lockoutFileTime = s.Properties("lockouttime")(0)
                            ' FromFileTime turns the count of 100-nanosecond ticks since 1601 UTC
                            ' into local time for display.
                            lockout = DateTime.FromFileTime(lockoutFileTime)
                            lstUsers.Items.Add(LockedUsers(sr) & "   -   " & lockout)
                            Debug.Print("Number " & sr & " Users")
                        End If

                        ' This is true once sr reaches maxUser: that account and those after it
                        ' are not shown, and the read stops, as in getDC.
                        If (sr + 1 > maxUser) Then
                            'Will be removing the extra users
                            Debug.Print("Number " & sr & " User was deleted")
                            lblStatus.Text = "To many locked users's. Purchase the PRO version"
                            LockedUsers(sr) = Nothing
                            Exit For
                        End If
                        sr = 1 + sr

                    Next
                End Using
            End Using
        Catch ex As Exception
            lblStatus.Text = "Error searching the domain"
        End Try

        ' Always returns Nothing; the results live only in the list, the array and the status
        ' label.
        Return Nothing
    End Function
    Sub getDomain()
        'used to read the domain with that desired ADUser.
        Dim text As New System.IO.StreamReader("domain.ini")
        Dim sr As Integer = 0
        'loops a little to look for the domain.ini to read as a text file
        Debug.Print("Looking for domain.ini")
        ' Reads at most the first two lines: the first is the display domain, the second the LDAP
        ' base used by both searches. A one-line file leaves domainLDAP unset.
        While text.Peek <> -1
            If sr = 0 Then
                'line 0 for the ini file
                domain = text.ReadLine()
            End If
            If sr = 1 Then
                'line 1 for the ini file
                domainLDAP = text.ReadLine()
                Exit While
            End If
            sr = sr + 1
        End While
        text.Close()
    End Sub
    Sub getDC()
        'gets the domain controllers
        Dim text As New System.IO.StreamReader("dc.ini")
        Dim sr As Integer = 0
        While text.Peek <> -1
            ' The first three lines of dc.ini fill slots 0 to 2; if a fourth line exists it is not
            ' read, slot 3 is set to Nothing and the loop stops, so every later line is ignored.
            If sr < maxDC Then
                domainControllers(sr) = text.ReadLine()
                Debug.Print("Number " & sr & " DC")
            End If
            If sr + 1 > maxDC Then
                Debug.Print("Number " & sr & " DC was deleted")
                lblStatus.Text = "To many DC's. You must purchase the PRO version"
                domainControllers(sr) = Nothing
                Exit While
            End If
            sr = sr + 1
        End While
        text.Close()
    End Sub
    Function ListUserGroups()
        'this is used to list the groups of the selected user.
        'At this time I do not use it.
        Dim TheDomain As String = domain
        Dim TheUser As String = lstUsers.SelectedItem
        Dim UsersGroups As String = Nothing
        Dim objGroups As Object
        Dim objUser As Object

        objUser = GetObject("WinNT://" & TheDomain & "/" & TheUser)
        For Each objGroups In objUser.Groups
            UsersGroups = UsersGroups & objGroups.Name & vbCrLf
        Next
        objUser = Nothing
        objGroups = Nothing
        Return UsersGroups

    End Function
    Private Sub Unlock(ByVal username As String)
        Dim dcIndex As Integer = 0
        For Each objItem As String In domainControllers
            ' VB compares a String with Nothing as with an empty string, so unset slots and blank
            ' lines from dc.ini are both skipped. Every other controller is tried, and the label
            ' keeps only the last controller's message.
            If domainControllers(dcIndex) <> Nothing Then
                Debug.Print(domainControllers(dcIndex))
                lblStatus.Text = UnlockAccount(username, domainControllers(dcIndex))
            End If
            dcIndex = 1 + dcIndex
        Next
    End Sub
    Function UnlockAccount(ByVal username As String, ByVal DC As String)
        'used to unlock the account on the DC
        Dim returnValue As String = Nothing
        Try
            If DC <> Nothing Then
                Using de = New DirectoryEntry("LDAP://" & DC & ":389/" & domainLDAP), searcher As New DirectorySearcher(de)
                    ' The backslash is escaped first so the backslashes added for *, ( and ) are
                    ' not escaped again; for example a(b becomes a\28b and matches that literal
                    ' name instead of changing the filter.
                    searcher.Filter = "(SAMAccountName=" & username.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29") & ")"
                    searcher.CacheResults = False
                    ' If no account matches, FindOne returns Nothing and the next call throws,
                    ' which the Catch turns into the error message.
                    Dim result As SearchResult = searcher.FindOne()

                    Using ue = result.GetDirectoryEntry()
                        With ue
                            ' Writing 0 to lockoutTime clears the lockout. It is written as a string, as
                            ' Mono's CommitChanges casts each changed value to String.
                            .Properties("LockOutTime").Value = "0"
                        End With
                        ue.CommitChanges()
                    End Using
                    returnValue = "Account was unlocked"
                End Using
            End If
        Catch ex As Exception
            Debug.Print(ex.ToString())
            returnValue = "Error with one of the DC's"

        End Try
        Return returnValue
    End Function

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'calls the init values
        Debug.Print("Running")

        ' Order matters: getDomain must run first because the search needs domainLDAP, and getDC
        ' must run before any unlock can reach a controller.
        getDomain()
        getLockedUsers()
        getDC()
        lblDomain.Text = "Domain:  " & domain

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        getLockedUsers()
    End Sub

    Private Sub btnAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbout.Click
        About.Show()
    End Sub
End Class
