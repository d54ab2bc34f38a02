''' <summary>
''' One test a job, and the branches they rest on. Each runs the program in a child process
''' through Scenarios, with EACS_73 on the SQL Server stand-in and the fixture ac072.mdb as the
''' chosen file.
''' </summary>
<TestFixture>
Public Class JobTests

    ''' <summary>
    ''' Four levels up from the test output folder; the fixture and the schema script are found from
    ''' it.
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(TestContext.CurrentContext.TestDirectory, "../../../.."))
    Private Shared ReadOnly Source As String = Path.GetFullPath(Path.Combine(Root, "../shared/fixtures/ac072.mdb"))
    Private Shared ReadOnly Target As String = Path.Combine(Environment.GetEnvironmentVariable("SQLSTUB_DATA"), "EACS_73.db")

    ''' <summary>
    ''' Runs a scenario in a child process, with the registry folder given or the stand-in's own,
    ''' and returns what it printed. Its error output is left out: after End, Mono's finalizers
    ''' may report a form they fail to dispose.
    ''' </summary>
    Private Shared Function Run(ByVal registry As String, ByVal ParamArray args() As String) As String
        Return Run(Child(registry, args))
    End Function

    Private Shared Function Child(ByVal registry As String, ByVal args() As String) As ProcessStartInfo
        ' Starts this test assembly under mono, so the arguments reach Scenarios.Main; each is
        ' wrapped in double quotes so that one such as "without times" stays a single argument.
        Dim start As New ProcessStartInfo("mono", """" & GetType(JobTests).Assembly.Location & """ " & String.Join(" ", args.Select(Function(a) """" & a & """")))
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        start.RedirectStandardError = True
        If registry IsNot Nothing Then start.EnvironmentVariables("MONO_REGISTRY_PATH") = registry
        Return start
    End Function

    Private Shared Function Run(ByVal start As ProcessStartInfo) As String
        Using child As Process = Process.Start(start)
            ' Both pipes are read asynchronously so that a full pipe cannot stall the child while
            ' WaitForExit waits; error output is drained and dropped. After 60 seconds the child
            ' is killed and the test fails.
            child.StandardError.ReadToEndAsync()
            Dim output = child.StandardOutput.ReadToEndAsync()
            Dim ended As Boolean = child.WaitForExit(60000)
            If Not ended Then child.Kill()
            Assert.That(ended, "the program did not end")
            Return output.Result
        End Using
    End Function

    Private Shared Function Query(ByVal sql As String) As DataTable
        Dim table As New DataTable()
        Using adapter As New SqliteDataAdapter(sql, "Data Source=" & Target)
            adapter.Fill(table)
        End Using
        Return table
    End Function

    ''' <summary>
    ''' Rebuilds EACS_73 from the schema script before each test, so no test sees rows another
    ''' wrote; deleting first makes the script start from an empty file.
    ''' </summary>
    <SetUp>
    Public Sub NewTarget()
        File.Delete(Target)
        Using con As New SqliteConnection("Data Source=" & Target)
            con.Open()
            Using cmd As New SqliteCommand(File.ReadAllText(Path.Combine(Root, "src/EACS_73.sql")), con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    <Test>
    Public Sub StartOpensInTurkish()
        ' The first texts line is printed before any language is chosen, so it shows the texts the
        ' form opens with.
        StringAssert.StartsWith("texts: AC-072 den AC-073 e Veri Aktarım Programı | Eski Veri Tabanı Yolu | Aktar | Gözat | Çıkış" & vbLf, Run(Nothing, "language"))
    End Sub

    <Test>
    Public Sub LanguageSetsEnglishAndTurkishTextsAndRussianNone()
        Dim texts = Run(Nothing, "language").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.StartsWith("texts: ")).ToArray()
        Dim english As String = "texts: Transfer Data AC-072 To AC-073 | Old Database | Transfer | Browse | Exit"
        ' The lines after the first come from indexes 0, 2 and 1: index 2 follows English and
        ' changes nothing, so it still shows English, and index 1 brings back the opening Turkish
        ' texts.
        Assert.That(texts.Skip(1), [Is].EqualTo({english, english, texts(0)}))
    End Sub

    <Test>
    Public Sub TransferCopiesGatesDepartmentsAndPersons()
        Dim output As String = Run(Nothing, "transfer", Source)
        ' The fixture holds three persons; the message box closes before the form does, and closed
        ' shows that Application.Run returned.
        StringAssert.Contains("message: BİLGİ | 3 Personel Veri Tabanına Aktarıldı." & vbLf & "closing: Aktarılan Personel Sayısı : 3" & vbLf & "closed", output)

        Dim gates As DataTable = Query("select * from Gates where gateno <= 4 order by gateno")
        ' Skip(1) drops gateno, the ordering key; the fifth row with gateno up to 4 has empty or
        ' null name, duration and Voice, which join to two spaces.
        Assert.That(gates.Rows(0).ItemArray.Skip(1), [Is].EqualTo(New Object() {"KeyPad", 1, 1, False, True, "Ornek1.wav"}))
        Assert.That(gates.AsEnumerable().Select(Function(g) g("name") & " " & g("duration") & " " & g("Voice")),
                    [Is].EqualTo({"KeyPad 1 False", "Giris Kapisi 5 True", "Cikis Kapisi 3 False", "Otopark 7 True", "  "}))
        Assert.That(Query("select department || ' ' || Password || ' ' || code from Departments").AsEnumerable().Select(Function(d) d(0)),
                    [Is].EquivalentTo({"URETIM 1234 1", "MUHASEBE 9999 0"}))

        Dim persons As DataTable = Query("select * from Personnels order by persid")
        ' 4294967295 is 2^32 − 1, past Int32.MaxValue, so this row checks that a large persid
        ' comes through whole; the empty address shows as [].
        Assert.That(persons.AsEnumerable().Select(Function(p) p("persid") & " " & p("name") & " " & p("department") & " [" & p("address") & "]"),
                    [Is].EqualTo({"1001 Ahmet URETIM [Ataturk Cad. No 5 Ankara]", "1002 Ayse TÜM DEPARTMANLAR []", "4294967295 Mehmet MUHASEBE [Cumhuriyet Mah. Blok A Istanbul]"}))
        ' Range(47, 53) yields 47 to 99, so every person must have gate0 and the gate and motion
        ' columns 47 to 99 set.
        Dim fixedOn = {"gate0"}.Concat(Enumerable.Range(47, 53).SelectMany(Function(n) {"gate" & n, "motion" & n}))
        For Each person As DataRow In persons.Rows
            Assert.That(fixedOn.All(Function(column) CBool(person(column))) AndAlso Not CBool(person("hexadecimal")), "gate0, 47 to 99 set, hexadecimal not: " & person("persid").ToString())
        Next
        ' Mesaj's tarih is the day of the run as yyyyMMdd, one row per person.
        Dim today As String = Date.Today.ToString("yyyyMMdd")
        Assert.That(Query("select persid, tarih from Mesaj order by persid").AsEnumerable().Select(Function(m) m(0) & " " & m(1)),
                    [Is].EqualTo({"1001 " & today, "1002 " & today, "4294967295 " & today}))
        Dim floors = Query("select * from Elevators").AsEnumerable()
        ' Three elevator rows, each with exactly 48 true columns after its first.
        Assert.That(floors.Count() = 3 AndAlso floors.All(Function(e) e.ItemArray.Skip(1).Count(Function(f) CBool(f)) = 48))
        ' One KapiSaat and one TblCounter row per transferred person.
        Assert.That(Query("select count(distinct persid), count(*) from KapiSaat").Rows(0).ItemArray, [Is].EqualTo({3, 3}))
        Assert.That(Query("select count(distinct persid), count(*) from TblCounter").Rows(0).ItemArray, [Is].EqualTo({3, 3}))
    End Sub

    <Test>
    Public Sub RerunSkipsPersonsAndDepartmentsAlreadyThere()
        ' Person 1001 and department URETIM already exist, so only two persons are transferred,
        ' totals stay at three and two, and Mesaj gets rows only for the two new persons.
        Query("insert into Personnels (persid, name) values (1001, 'Ahmet'); insert into Departments values ('URETIM', '1', 0)")
        StringAssert.Contains("closing: Aktarılan Personel Sayısı : 2", Run(Nothing, "transfer", Source))
        Assert.That(Query("select count(*) from Personnels").Rows(0)(0), [Is].EqualTo(3))
        Assert.That(Query("select count(*) from Departments").Rows(0)(0), [Is].EqualTo(2))
        Assert.That(Query("select persid from Mesaj order by persid").AsEnumerable().Select(Function(m) m(0)), [Is].EqualTo({1002, 4294967295L}))
    End Sub

    <Test>
    Public Sub TransferWithoutFileWarnsAndEnablesBothButtons()
        ' With no file argument, Scenarios leaves TextBox1 empty, prints both buttons' Enabled
        ' after the click and closes the form; no KeyPad gate means nothing was written.
        StringAssert.Contains("message: UYARI | Aktarılacak Dosyayı Seçiniz !" & vbLf & "enabled: True True", Run(Nothing, "transfer"))
        Assert.That(Query("select count(*) from Gates where name = 'KeyPad'").Rows(0)(0), [Is].EqualTo(0))
    End Sub

    <Test>
    Public Sub TransferEndsWithoutSqlServer()
        Dim registry As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim output As String = Run(registry, "transfer", Source)
        StringAssert.Contains("message: HATA | SQL SERVER KURULU DEĞİL! LÜTFEN PROGRAM SATICINIZLA GÖRÜŞÜNÜZ", output)
        StringAssert.DoesNotContain("closed", output)
        Directory.CreateDirectory(Path.Combine(registry, "LocalMachine/software/microsoft/microsoft sql server"))
        output = Run(registry, "transfer", Source)
        StringAssert.Contains("message: HATA | SQL SERVER KURULUM HATASI! LÜTFEN PROGRAM SATICINIZLA GÖRÜŞÜNÜZ", output)
        StringAssert.DoesNotContain("closed", output)
    End Sub

    <Test>
    Public Sub TransferTakesPersonsWithoutTimes()
        ' A third argument makes Scenarios clear zaman1 to zaman8 of every source person; all
        ' three are still transferred.
        StringAssert.Contains("message: BİLGİ | 3 Personel Veri Tabanına Aktarıldı.", Run(Nothing, "transfer", Source, "without times"))
    End Sub

    <Test>
    Public Sub TransferEndsWithoutEacs73OrAnyServer()
        File.Delete(Target)
        Dim output As String = Run(Nothing, "transfer", Source)
        StringAssert.Contains("message: UYARI | Önce AC-073.Exe yi Çalıştırıp Veritabanı Oluşturun", output)
        StringAssert.DoesNotContain("closed", output)

        ' In a network namespace of its own, with only loopback up, no SQL Server answers.
        Dim start As ProcessStartInfo = Child(Nothing, {"transfer", Source})
        ' The mono command line built by Child is rerun inside sh -c under unshare -n, and the
        ' same warning must follow.
        start.Arguments = "-n sh -c 'ip link set lo up && exec mono " & start.Arguments & "'"
        start.FileName = "unshare"
        output = Run(start)
        StringAssert.Contains("message: UYARI | Önce AC-073.Exe yi Çalıştırıp Veritabanı Oluşturun", output)
        StringAssert.DoesNotContain("closed", output)
    End Sub

    <Test>
    Public Sub BrowseOffersMdbFilesAndCancelLeavesNoFile()
        ' Browse prints the dialog's filter; the dialog is closed as Cancel, so TextBox1 stays
        ' empty and nothing follows "file: ".
        StringAssert.Contains("file dialog: *.mdb | *.mdb" & vbLf & "file: " & vbLf, Run(Nothing, "browse"))
    End Sub

    <Test>
    Public Sub ExitEndsTheProgram()
        ' Exit ends the process before anything is printed, not even the closed line.
        Assert.That(Run(Nothing, "exit"), [Is].Empty)
    End Sub

End Class
