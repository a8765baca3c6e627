' The program's jobs, run through its own Form1 against the stand-in domain controller (stubs/dc).
Public Class JobTests
    ''' <summary>
    ''' A lockoutTime in 100-nanosecond file-time ticks, which DateTime.FromFileTime turns into the
    ''' local time shown in the list.
    ''' </summary>
    Const Locked As Long = 134100000000000000

    Private Shared Function Ldap(ByVal tool As String, ByVal args As String, Optional ByVal input As String = "") As String
        ' Runs an OpenLDAP client with simple authentication (-x) against the local server, with
        ' only stdin and stdout redirected.
        Dim p = Process.Start(New ProcessStartInfo(tool, "-x -H ldap://localhost:389/ " & args) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        p.StandardInput.Write(input)
        ' Closing stdin signals end of input, so the tool stops waiting for more LDIF.
        p.StandardInput.Close()
        ' Reading all output before WaitForExit stops a full pipe from blocking the child while
        ' this call waits for it.
        Dim output = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return output
    End Function

    ' Empties the domain (slapd refuses to delete the domain entry itself) and makes these
    ' accounts: each name with its lockoutTime.
    Private Shared Sub MakeUsers(ByVal users As Dictionary(Of String, Long))
        ' -r deletes the whole subtree beneath the base entry.
        Ldap("ldapdelete", "-r DC=corp,DC=example,DC=com")
        Dim ldif = ""
        For Each u In users
            ' Each entry ends with a blank line, which separates LDIF records, and an empty
            ' dictionary yields empty input, leaving the domain without accounts.
            ldif &= "dn: CN=" & u.Key & ",DC=corp,DC=example,DC=com" & vbLf & "objectClass: user" & vbLf & "cn: " & u.Key & vbLf & "sAMAccountName: " & u.Key & vbLf & "lockoutTime: " & u.Value & vbLf & vbLf
        Next
        Ldap("ldapadd", "", ldif)
    End Sub

    Private Shared Function LockoutTime(ByVal name As String) As String
        ' -LLL prints bare LDIF, and Single throws unless exactly one lockoutTime line comes back.
        ' Substring(13) drops the 13-character "lockoutTime: " prefix, so "lockoutTime: 0" yields
        ' "0".
        Return Ldap("ldapsearch", "-LLL -b DC=corp,DC=example,DC=com (sAMAccountName=" & name & ") lockoutTime").Split(vbLf(0)).Single(Function(l) l.StartsWith("lockoutTime: ")).Substring(13)
    End Function

    ' Open connections from this machine to the stand-in controller (remote port 389 is 0185).
    Private Shared Function Connections() As Integer
        ' Fields are split on runs of spaces: index 2 is the remote address:port in hex, and index
        ' 3 is the state, where 01 means established. The header line matches neither.
        Return IO.File.ReadAllLines("/proc/net/tcp").Select(Function(l) l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)).Count(Function(c) c(2).EndsWith(":0185") AndAlso c(3) = "01")
    End Function

    ' Writes dc.ini (one controller a line) beside the shipped domain.ini and opens Form1 there.
    Private Shared Function Open(ByVal ParamArray controllers() As String) As Form1
        ' Relative paths such as dc.ini and domain.ini then resolve in the test binaries' folder.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        ' With no arguments, a single localhost controller is written.
        IO.File.WriteAllLines("dc.ini", If(controllers.Length = 0, {"localhost"}, controllers))
        Dim f As New Form1
        ' Show raises the form's Load event before it returns, so tests can read the form's state
        ' right after Open.
        f.Show()
        Return f
    End Function

    <Fact> Sub StartShowsTheDomain()
        Using f = Open()
            Assert.Equal("ADUnlocker", f.Text)
            Assert.Equal("Domain:  CORP", f.lblDomain.Text)
        End Using
    End Sub

    <Fact> Sub AboutButtonOpensAboutWithVersion()
        Using f = Open()
            f.btnAbout.PerformClick()
            ' Single also fails if the click opened no About form or more than one.
            Using about = Application.OpenForms.OfType(Of About)().Single()
                Assert.Contains(GetType(About).Assembly.GetName().Version.ToString(), about.lblVersion.Text)
            End Using
        End Using
    End Sub

    <Fact> Sub ListsExactlyTheLockedAccounts()
        ' bob's time is 36,000,000,000 ticks (one hour) after alice's. carol's 0 is expected to
        ' stay off the list, so only two entries should appear.
        MakeUsers(New Dictionary(Of String, Long) From {{"alice", Locked}, {"bob", Locked + 36000000000}, {"carol", 0}})
        Using f = Open()
            ' Each item is the name, three spaces, a dash, three spaces and the local lock time.
            ' Sorting removes any dependence on the order the server returns.
            Assert.Equal({"alice   -   " & DateTime.FromFileTime(Locked), "bob   -   " & DateTime.FromFileTime(Locked + 36000000000)}, f.lstUsers.Items.Cast(Of String)().OrderBy(Function(s) s))
            ' A refresh leaves no connection open.
            Dim before = Connections()
            f.getLockedUsers()
            Assert.Equal(before, Connections())
        End Using
        ' A domain path that no controller serves is reported.
        Dim shipped = IO.File.ReadAllLines("domain.ini")
        ' Replaces the base DN with one under which the server holds no entries.
        IO.File.WriteAllLines("domain.ini", {"CORP", "DC=wrong,DC=example,DC=com"})
        Try
            Using f = Open()
                Assert.Empty(f.lstUsers.Items)
                Assert.Equal("Error searching the domain", f.lblStatus.Text)
            End Using
        Finally
            ' Restoring in Finally keeps later tests on the shipped domain even when an assertion
            ' above fails.
            IO.File.WriteAllLines("domain.ini", shipped)
        End Try
    End Sub

    <Fact> Sub ListsAtMostFiveLockedAccounts()
        ' Exactly five locked accounts fill the list without the limit message.
        MakeUsers(Enumerable.Range(1, 5).ToDictionary(Function(i) "user" & i, Function(i) Locked))
        Using f = Open()
            Assert.Equal(5, f.lstUsers.Items.Count)
            Assert.Equal("", f.lblStatus.Text)
        End Using
        ' Six and seven accounts both show five items plus the message, so the cap applies to what
        ' is listed, not to how many accounts exist.
        For Each count In {6, 7}
            MakeUsers(Enumerable.Range(1, count).ToDictionary(Function(i) "user" & i, Function(i) Locked))
            Using f = Open()
                Assert.Equal(5, f.lstUsers.Items.Count)
                Assert.Equal("To many locked users's. Purchase the PRO version", f.lblStatus.Text)
            End Using
        Next
    End Sub

    <Fact> Sub KeepsAtMostThreeControllers()
        ' An empty domain leaves the controller count as the only thing under test.
        MakeUsers(New Dictionary(Of String, Long))
        Using f = Open("localhost", "localhost", "localhost")
            Assert.Equal("", f.lblStatus.Text)
        End Using
        ' Three lines pass and a fourth triggers the message, which puts the limit at three.
        Using f = Open("localhost", "localhost", "localhost", "localhost")
            Assert.Equal("To many DC's. You must purchase the PRO version", f.lblStatus.Text)
        End Using
    End Sub

    <Fact> Sub UnlockClearsTheSelectedAccount()
        MakeUsers(New Dictionary(Of String, Long) From {{"alice", Locked}, {"bob", Locked}})
        Using f = Open()
            ' FindIndex finds bob wherever the server placed him, and the trailing space keeps
            ' longer names beginning with bob from matching.
            f.lstUsers.SelectedIndex = f.lstUsers.Items.Cast(Of String)().ToList().FindIndex(Function(s) s.StartsWith("bob "))
            Assert.StartsWith("bob ", f.lstUsers.SelectedItem)
            f.btnUnlock.PerformClick()
            Assert.Equal("Account was unlocked", f.lblStatus.Text)
            ' A lockoutTime of 0 read back from the server shows the change actually reached it.
            Assert.Equal("0", LockoutTime("bob"))
            f.getLockedUsers()
            ' Splitting on a space keeps just the name before the separator.
            Assert.Equal({"alice"}, f.lstUsers.Items.Cast(Of String)().Select(Function(s) s.Split(" "c)(0)))
        End Using
    End Sub

    <Fact> Sub UnreachableControllerIsReported()
        MakeUsers(New Dictionary(Of String, Long) From {{"alice", Locked}})
        ' The .invalid top-level domain is reserved and never resolves, so the only controller
        ' cannot be reached.
        Using f = Open("unreachable.invalid")
            f.lstUsers.SelectedIndex = 0
            f.btnUnlock.PerformClick()
            Assert.Equal("Error with one of the DC's", f.lblStatus.Text)
            ' alice stays locked because the only listed controller failed.
            Assert.Equal(Locked.ToString(), LockoutTime("alice"))
        End Using
    End Sub

    <Fact> Sub FilterCharactersInANameMatchNoAccount()
        MakeUsers(New Dictionary(Of String, Long) From {{"alice", Locked}, {"bob", Locked}})
        Using f = Open()
            ' A filter wildcard, a backslash hex escape and parentheses must each be taken
            ' literally, so none of them names a real account and every call reports the error.
            For Each name In {"*", "\62ob", "(bob)"}
                Assert.Equal("Error with one of the DC's", f.UnlockAccount(name, "localhost"))
            Next
        End Using
        ' Neither account may have been unlocked by any of those names.
        Assert.Equal(Locked.ToString(), LockoutTime("alice"))
        Assert.Equal(Locked.ToString(), LockoutTime("bob"))
    End Sub
End Class
