' Copies access-control data from an Access .mdb file, opened read-only through Jet, into the
' EACS_73 SQL Server database. Button3_Click checks the registry for an SQL Server installation,
' picks the server name, confirms that EACS_73 exists, runs KapiAktar and DepartmentAktar
' synchronously, and then starts Timer2. Timer2 fires once and calls PersonnelAktar, which loads
' the source Personnels table into dsPers and starts Timer1. Timer1 then moves one person per tick
' through PersonelVarmi and PersonelKaydet, and after each successful insert it adds a message
' row, an elevator row, a time-window row and a counter row. Form fields carry the shared state:
' the server name, the row cursor and row count, the count of inserted persons, and the flags that
' decide whether the closing summary appears.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Data.DataTable
Imports System.Data.OleDb
Imports Microsoft.Win32

''' <summary>
''' All logic lives in the form. Every database helper builds its own connection from
''' AnaFormVeritabaniAdi and closes it before returning, so no connection is shared between calls.
''' The only thing that ties them together is the server name held in that field.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Selects the language of error messages and captions: 1 is Turkish, 2 is Russian and 3 is
    ''' English. ComboBox1_SelectedIndexChanged sets it, and Button3_Click reads it when a registry
    ''' check fails.
    ''' </summary>
    Dim Language As Integer
    ''' <summary>
    ''' Receives the text of the SQL Server registry key. Only whether reading that key throws is
    ''' acted upon.
    ''' </summary>
    Dim SQLVarmi As String = ""
    ''' <summary>
    ''' Server part of every SQL connection string. Button3_Click sets it to .\SQLEXPRESS or to the
    ''' default local instance ".", and GetVeritabaniVarmi may reset it to "." afterwards. It must
    ''' be set before any helper below opens a connection.
    ''' </summary>
    Dim AnaFormVeritabaniAdi As String

    'DB Variable
    Dim persid As Double


    ''' <summary>
    ''' Like SQLVarmi, it receives registry key text only as a presence check, here for the instance
    ''' subkeys.
    ''' </summary>
    Dim SQLInstanceVarmi As String = ""

    ''' <summary>
    ''' From here down to motion99, these fields stage one source Personnels row. Timer1_Tick
    ''' overwrites them on every tick and passes them straight to PersonelKaydet, so they carry no
    ''' meaning between ticks.
    ''' </summary>
    Dim persih As String
    Dim persid1 As Double
    Dim persid2 As Double
    Dim persid3 As Double
    Dim persid4 As Double
    ''' <summary>
    ''' Timer1_Tick always sets this to False rather than reading it from the source row.
    ''' </summary>
    Dim hexadecimal As Boolean
    Dim personName As String
    Dim surname As String
    ''' <summary>
    ''' Holds the source department. A null value is replaced by the all-departments name before the
    ''' insert.
    ''' </summary>
    Dim department As String
    ''' <summary>
    ''' Holds the three source address parts joined by spaces, or an empty string when any part is
    ''' null.
    ''' </summary>
    Dim address As String
    Dim phone As String
    Dim mobil As String
    Dim access As Integer
    Dim credit As Integer
    ''' <summary>
    ''' Boolean copied from the source time column without a null check.
    ''' </summary>
    Dim time As Boolean
    ''' <summary>
    ''' Each timeN field holds the text of the matching zaman column, or the current short time text
    ''' when that column is null.
    ''' </summary>
    Dim time1 As String
    Dim time2 As String
    Dim time3 As String
    Dim time4 As String
    Dim time5 As String
    Dim time6 As String
    Dim time7 As String
    Dim time8 As String
    ''' <summary>
    ''' The two sifre values are copied as integers and must not be null in the source.
    ''' </summary>
    Dim sifre1 As Integer
    Dim sifre2 As Integer
    Dim apb As Boolean
    ''' <summary>
    ''' State and picture fall back to 0 and an empty string when the source holds null.
    ''' </summary>
    Dim state As Integer
    Dim picture As String
    ''' <summary>
    ''' Each gate/motion pair mirrors the same-numbered Boolean columns of the current source row.
    ''' </summary>
    Dim gate1 As Boolean
    Dim motion1 As Boolean
    Dim gate2 As Boolean
    Dim motion2 As Boolean
    Dim gate3 As Boolean
    Dim motion3 As Boolean
    Dim gate4 As Boolean
    Dim motion4 As Boolean
    Dim gate5 As Boolean
    Dim motion5 As Boolean
    Dim gate6 As Boolean
    Dim motion6 As Boolean
    Dim gate7 As Boolean
    Dim motion7 As Boolean
    Dim gate8 As Boolean
    Dim motion8 As Boolean
    Dim gate9 As Boolean
    Dim motion9 As Boolean
    Dim gate10 As Boolean
    Dim motion10 As Boolean
    Dim gate11 As Boolean
    Dim motion11 As Boolean
    Dim gate12 As Boolean
    Dim motion12 As Boolean
    Dim gate13 As Boolean
    Dim motion13 As Boolean
    Dim gate14 As Boolean
    Dim motion14 As Boolean
    Dim gate15 As Boolean
    Dim motion15 As Boolean
    Dim gate16 As Boolean
    Dim motion16 As Boolean
    Dim gate17 As Boolean
    Dim motion17 As Boolean
    Dim gate18 As Boolean
    Dim motion18 As Boolean
    Dim gate19 As Boolean
    Dim motion19 As Boolean
    Dim gate20 As Boolean
    Dim motion20 As Boolean
    Dim gate21 As Boolean
    Dim motion21 As Boolean
    Dim gate22 As Boolean
    Dim motion22 As Boolean
    Dim gate23 As Boolean
    Dim motion23 As Boolean
    Dim gate24 As Boolean
    Dim motion24 As Boolean
    Dim gate25 As Boolean
    Dim motion25 As Boolean
    Dim gate26 As Boolean
    Dim motion26 As Boolean
    Dim gate27 As Boolean
    Dim motion27 As Boolean
    Dim gate28 As Boolean
    Dim motion28 As Boolean
    Dim gate29 As Boolean
    Dim motion29 As Boolean
    Dim gate30 As Boolean
    Dim motion30 As Boolean
    Dim gate31 As Boolean
    Dim motion31 As Boolean
    Dim gate32 As Boolean
    Dim motion32 As Boolean
    Dim gate33 As Boolean
    Dim motion33 As Boolean
    Dim gate34 As Boolean
    Dim motion34 As Boolean
    Dim gate35 As Boolean
    Dim motion35 As Boolean
    Dim gate36 As Boolean
    Dim motion36 As Boolean
    Dim gate37 As Boolean
    Dim motion37 As Boolean
    Dim gate38 As Boolean
    Dim motion38 As Boolean
    Dim gate39 As Boolean
    Dim motion39 As Boolean
    Dim gate40 As Boolean
    Dim motion40 As Boolean
    Dim gate41 As Boolean
    Dim motion41 As Boolean
    Dim gate42 As Boolean
    Dim motion42 As Boolean
    Dim gate43 As Boolean
    Dim motion43 As Boolean
    Dim gate44 As Boolean
    Dim motion44 As Boolean
    Dim gate45 As Boolean
    Dim motion45 As Boolean
    Dim gate46 As Boolean
    Dim motion46 As Boolean
    Dim gate47 As Boolean
    Dim motion47 As Boolean
    Dim gate48 As Boolean
    Dim motion48 As Boolean
    Dim gate49 As Boolean
    Dim motion49 As Boolean
    Dim gate50 As Boolean
    Dim motion50 As Boolean
    Dim gate51 As Boolean
    Dim motion51 As Boolean
    Dim gate52 As Boolean
    Dim motion52 As Boolean
    Dim gate53 As Boolean
    Dim motion53 As Boolean
    Dim gate54 As Boolean
    Dim motion54 As Boolean
    Dim gate55 As Boolean
    Dim motion55 As Boolean
    Dim gate56 As Boolean
    Dim motion56 As Boolean
    Dim gate57 As Boolean
    Dim motion57 As Boolean
    Dim gate58 As Boolean
    Dim motion58 As Boolean
    Dim gate59 As Boolean
    Dim motion59 As Boolean
    Dim gate60 As Boolean
    Dim motion60 As Boolean
    Dim gate61 As Boolean
    Dim motion61 As Boolean
    Dim gate62 As Boolean
    Dim motion62 As Boolean
    Dim gate63 As Boolean
    Dim motion63 As Boolean
    Dim gate64 As Boolean
    Dim motion64 As Boolean
    Dim gate65 As Boolean
    Dim motion65 As Boolean
    Dim gate66 As Boolean
    Dim motion66 As Boolean
    Dim gate67 As Boolean
    Dim motion67 As Boolean
    Dim gate68 As Boolean
    Dim motion68 As Boolean
    Dim gate69 As Boolean
    Dim motion69 As Boolean
    Dim gate70 As Boolean
    Dim motion70 As Boolean
    Dim gate71 As Boolean
    Dim motion71 As Boolean
    Dim gate72 As Boolean
    Dim motion72 As Boolean
    Dim gate73 As Boolean
    Dim motion73 As Boolean
    Dim gate74 As Boolean
    Dim motion74 As Boolean
    Dim gate75 As Boolean
    Dim motion75 As Boolean
    Dim gate76 As Boolean
    Dim motion76 As Boolean
    Dim gate77 As Boolean
    Dim motion77 As Boolean
    Dim gate78 As Boolean
    Dim motion78 As Boolean
    Dim gate79 As Boolean
    Dim motion79 As Boolean
    Dim gate80 As Boolean
    Dim motion80 As Boolean
    Dim gate81 As Boolean
    Dim motion81 As Boolean
    Dim gate82 As Boolean
    Dim motion82 As Boolean
    Dim gate83 As Boolean
    Dim motion83 As Boolean
    Dim gate84 As Boolean
    Dim motion84 As Boolean
    Dim gate85 As Boolean
    Dim motion85 As Boolean
    Dim gate86 As Boolean
    Dim motion86 As Boolean
    Dim gate87 As Boolean
    Dim motion87 As Boolean
    Dim gate88 As Boolean
    Dim motion88 As Boolean
    Dim gate89 As Boolean
    Dim motion89 As Boolean
    Dim gate90 As Boolean
    Dim motion90 As Boolean
    Dim gate91 As Boolean
    Dim motion91 As Boolean
    Dim gate92 As Boolean
    Dim motion92 As Boolean
    Dim motion93 As Boolean
    Dim gate93 As Boolean
    Dim motion94 As Boolean
    Dim gate94 As Boolean
    Dim motion95 As Boolean
    Dim gate95 As Boolean
    Dim gate96 As Boolean
    Dim motion96 As Boolean
    Dim gate97 As Boolean
    Dim motion97 As Boolean
    Dim gate98 As Boolean
    Dim motion98 As Boolean
    Dim gate99 As Boolean
    Dim motion99 As Boolean
    '-------------------------
    Dim PersonelKayitVarmi, KapiKayitVarmi, DepartmanKayitVarmi, KapiSaatKayitVarmi As Boolean
    ''' <summary>
    ''' Cursor into dsPers that points at the next row Timer1_Tick will process. It advances once
    ''' per tick.
    ''' </summary>
    Dim index As Integer
    ''' <summary>
    ''' Number of source Personnels rows. Timer1_Tick finishes when index reaches this value.
    ''' </summary>
    Dim PersonelKayitSayisi As Integer = 0
    ''' <summary>
    ''' Holds the source Personnels rows between PersonnelAktar and the ticks of Timer1. It is
    ''' replaced only when the source table has rows.
    ''' </summary>
    Dim dsPers As New DataSet
    ''' <summary>
    ''' Number of persons inserted so far. It is raised before each insert and lowered again if
    ''' PersonelKaydet fails, so by the summary it equals the count of successful inserts.
    ''' </summary>
    Dim kayitedilenindex As Integer = 0


    ''' <summary>
    ''' End stops the process at once without raising the form's closing events, so an import
    ''' running on Timer1 is cut off between two persons.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        End
    End Sub

    ''' <summary>
    ''' Validates the chosen file, finds the SQL Server instance through the registry and confirms
    ''' that EACS_73 exists. It then imports gates and departments on the UI thread and hands the
    ''' personnel import to Timer2. If a registry or database check fails, a message is shown and
    ''' End terminates the program.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        ' Both buttons stay disabled for the rest of the run. Only the empty-path branch below
        ' enables them again, so a second import cannot start while the timers are working.
        Button3.Enabled = False
        Button1.Enabled = False

        ' Resets the bar that KapiAktar, DepartmentAktar and Timer1_Tick advance one step per
        ' write.
        ProgressBar1.Value = 0
        ' An empty path is what Button1_Click leaves when the dialog is cancelled, so this branch
        ' also catches a cancelled browse.
        If TextBox1.Text = "" Then

            ' Warning text follows the combo index: 0 gives English and 1 gives Turkish. Index 2
            ' falls through without a message, but the buttons are still enabled again.
            If ComboBox1.SelectedIndex = 0 Then
                MessageBox.Show("please Select Transfer File !", "UYARI", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ElseIf ComboBox1.SelectedIndex = 1 Then
                MessageBox.Show("Aktarılacak Dosyayı Seçiniz !", "UYARI", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ElseIf ComboBox1.SelectedIndex = 2 Then

            End If
            Button3.Enabled = True
            Button1.Enabled = True

        Else

            Dim regKey1 As RegistryKey
            Dim regKey2 As RegistryKey

            ' Both registry reads below go through HKEY_LOCAL_MACHINE.
            regKey1 = Registry.LocalMachine
            ' OpenSubKey opens the key read-only, so no administrator rights are needed. In a 32-bit
            ' process on 64-bit Windows, HKLM\Software is read through the 32-bit registry view.
            regKey2 = regKey1.OpenSubKey("Software\Microsoft")
            Try
                ' OpenSubKey returns Nothing for a missing key, and calling ToString on Nothing
                ' throws. That exception is how the Catch detects that no SQL Server key exists.
                ' The same happens if Software\Microsoft itself could not be opened.
                SQLVarmi = regKey2.OpenSubKey("Microsoft SQL Server").ToString
            Catch ex As Exception
                ' The form is hidden before the message, so only the dialog remains. End then
                ' terminates without returning to the caller.
                Me.Hide()
                If Language = 1 Then
                    MessageBox.Show("SQL SERVER KURULU DEĞİL! LÜTFEN PROGRAM SATICINIZLA GÖRÜŞÜNÜZ", "HATA", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ElseIf Language = 2 Then
                    MessageBox.Show("СГЛ сервер не установлен! Просим вас связаться с программным продавцом", "ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ElseIf Language = 3 Then
                    MessageBox.Show("SQL SERVER IS NOT INSTALLED! PLEASE CONTACT YOUR PROGRAM VENDOR", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

                End
            End Try

            ' The key is reopened one level deeper to look for the MSSQL.1 instance subkey. If it
            ' is missing, the installation is treated as broken and the program ends the same way.
            regKey2 = regKey1.OpenSubKey("Software\Microsoft\Microsoft SQL Server")

            Try
                SQLInstanceVarmi = regKey2.OpenSubKey("MSSQL.1").ToString
            Catch ex As Exception
                Me.Hide()
                If Language = 1 Then
                    MessageBox.Show("SQL SERVER KURULUM HATASI! LÜTFEN PROGRAM SATICINIZLA GÖRÜŞÜNÜZ", "HATA", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ElseIf Language = 2 Then
                    MessageBox.Show("Ошибка в установке CГЛ сервера! Просим встретиться с программным продавцом", "ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ElseIf Language = 3 Then
                    MessageBox.Show("SQL SERVER INSTALLATION ERROR! PLEASE CONTACT YOUR PROGRAM VENDOR", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

                End
            End Try


            regKey2 = regKey1.OpenSubKey("Software\Microsoft\Microsoft SQL Server")
            ' A SQLEXPRESS subkey selects the named local instance .\SQLEXPRESS. Without it, the
            ' default local instance "." is used. This is only a first guess, because
            ' GetVeritabaniVarmi may still switch to ".".
            Try
                SQLInstanceVarmi = regKey2.OpenSubKey("SQLEXPRESS").ToString
                AnaFormVeritabaniAdi = ".\SQLEXPRESS"

            Catch ex As Exception
                AnaFormVeritabaniAdi = "."

            End Try


            ' GetVeritabaniVarmi must run before any import because it can change
            ' AnaFormVeritabaniAdi. If EACS_73 is found under neither server name, the program
            ' ends here.
            If GetVeritabaniVarmi() = False Then
                MessageBox.Show("Önce AC-073.Exe yi Çalıştırıp Veritabanı Oluşturun", "UYARI", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End
            End If

            ' Gates come first, then departments, and both finish before this handler returns.
            ' Personnel import continues later on the timers, so it starts only after these two.
            KapiAktar()
            DepartmentAktar()

            ' The label stays visible from now on. Timer1_Tick rewrites its text and colours for
            ' each inserted person.
            Label2.Visible = True
            Label2.BackColor = Color.Maroon
            Label2.ForeColor = Color.White
            If ComboBox1.SelectedIndex = 0 Then
                Label2.Text = "Transfer Process.Please Wait !"
            ElseIf ComboBox1.SelectedIndex = 1 Then
                Label2.Text = "Aktarma İşlemi Yapılıyor.Lütfen Bekleyiniz !"
            ElseIf ComboBox1.SelectedIndex = 2 Then
                Label2.Text = "Aktarma İşlemi Yapılıyor.Lütfen Bekleyiniz !"
            End If

            ' Starting Timer2 instead of calling PersonnelAktar directly lets this handler return
            ' before the personnel table is loaded.
            Timer2.Enabled = True

        End If

    End Sub


    ''' <summary>
    ''' Returns True when at least one Personnels row in EACS_73 has this persid. Count(*) always
    ''' yields exactly one row, so Rows(0) exists even when nothing matches. For example, a persid
    ''' that is not in the table gives sayi 0 and the result False.
    ''' </summary>
    Private Function PersonelVarmi(ByVal Persid As Double) As Boolean
        PersonelVarmi = False
        ' Integrated Security=SSPI makes the connection sign in as the Windows account running the
        ' program. All helpers in this form use the same pattern.
        Dim con As New SqlClient.SqlConnection("Server=" & AnaFormVeritabaniAdi & ";Database=EACS_73;Integrated Security=SSPI;user=sa")
        Dim da As New SqlClient.SqlDataAdapter("Select Count(*) as sayi From Personnels where Persid=@Persid", con)
        da.SelectCommand.Parameters.Add("@Persid", SqlDbType.BigInt).Value = Persid
        Dim Ds As New DataSet
        ' Fill opens the connection itself and closes it again when done, so no explicit Open or
        ' Close is needed here.
        da.Fill(Ds, "Personnels")
        If Ds.Tables(0).Rows(0).Item("sayi") > 0 Then
            PersonelVarmi = True
        End If
        Return PersonelVarmi
    End Function

    ''' <summary>
    ''' Same Count(*) check against Gates.gateno. KapiAktar uses it to decide whether a gate row
    ''' exists to be updated.
    ''' </summary>
    Private Function KapiVarmi(ByVal KapiNo As Integer) As Boolean
        KapiVarmi = False
        Dim con As New SqlClient.SqlConnection("Server=" & AnaFormVeritabaniAdi & ";Database=EACS_73;Integrated Security=SSPI;user=sa")
        Dim da As New SqlClient.SqlDataAdapter("Select Count(*) as sayi From Gates where gateno=@gateno", con)
        da.SelectCommand.Parameters.Add("@gateno", SqlDbType.Int).Value = KapiNo
        Dim Ds As New DataSet
        da.Fill(Ds, "Gates")
        If Ds.Tables(0).Rows(0).Item("sayi") > 0 Then
            KapiVarmi = True
        End If
        Return KapiVarmi
    End Function


    ''' <summary>
    ''' Same Count(*) check against Departments by name. DepartmentAktar inserts only when this is
    ''' False, so running the import again does not duplicate departments.
    ''' </summary>
    Private Function DepartmanVarmi(ByVal Departman As String) As Boolean
        DepartmanVarmi = False
        Dim con As New SqlClient.SqlConnection("Server=" & AnaFormVeritabaniAdi & ";Database=EACS_73;Integrated Security=SSPI;user=sa")
        Dim da As New SqlClient.SqlDataAdapter("Select Count(*) as sayi From Departments where department=@department", con)
        da.SelectCommand.Parameters.Add("@department", SqlDbType.NVarChar, 50).Value = Departman
        Dim Ds As New DataSet
        da.Fill(Ds, "Departments")
        If Ds.Tables(0).Rows(0).Item("sayi") > 0 Then
            DepartmanVarmi = True
        End If
        Return DepartmanVarmi
    End Function

    ''' <summary>
    ''' Inserts one KapiSaat row for a person and a gate. The row gets an order number, two times of
    ''' day and seven day flags. TarihAktif is 1, and both Tarih bounds are set to the same fixed
    ''' date text.
    ''' </summary>
    Private Sub KapiSaatKaydet(ByVal Persid As Double, ByVal Kapiid As Integer, ByVal sira As Integer, ByVal Zaman0 As Date, ByVal Zaman1 As Date, ByVal Gun1 As Boolean, ByVal Gun2 As Boolean, ByVal Gun3 As Boolean, ByVal Gun4 As Boolean, ByVal Gun5 As Boolean, ByVal Gun6 As Boolean, ByVal Gun7 As Boolean)

        Dim con As New SqlClient.SqlConnection("Server=" & AnaFormVeritabaniAdi & ";Database=EACS_73;Integrated Security=SSPI;user=sa")

        ' Both this Sub and PersonelZamanKayit insert into KapiSaat, but they name different
        ' column sets of that table.
        Dim cmd As New SqlClient.SqlCommand("Insert Into KapiSaat (Persid,Kapiid,sira,Zaman0,Zaman1,Gun1,Gun2,Gun3,Gun4,Gun5,Gun6,Gun7,TarihAktif,Tarih0,Tarih1) values (@Persid,@Kapiid,@sira,@Zaman0,@Zaman1,@Gun1,@Gun2,@Gun3,@Gun4,@Gun5,@Gun6,@Gun7,@TarihAktif,@Tarih0,@Tarih1)", con)
        cmd.Parameters.Add("@Persid", SqlDbType.BigInt).Value = Persid
        cmd.Parameters.Add("@Kapiid", SqlDbType.Int).Value = Kapiid
        cmd.Parameters.Add("@sira", SqlDbType.Int).Value = sira
        ' ToShortTimeString keeps only the time of day of Zaman0 and Zaman1. SqlClient converts
        ' that text to DateTime when the command runs.
        cmd.Parameters.Add("@Zaman0", SqlDbType.DateTime).Value = Zaman0.ToShortTimeString()
        cmd.Parameters.Add("@Zaman1", SqlDbType.DateTime).Value = Zaman1.ToShortTimeString()
        cmd.Parameters.Add("@Gun1", SqlDbType.Bit).Value = Gun1
        cmd.Parameters.Add("@Gun2", SqlDbType.Bit).Value = Gun2
        cmd.Parameters.Add("@Gun3", SqlDbType.Bit).Value = Gun3
        cmd.Parameters.Add("@Gun4", SqlDbType.Bit).Value = Gun4
        cmd.Parameters.Add("@Gun5", SqlDbType.Bit).Value = Gun5
        cmd.Parameters.Add("@Gun6", SqlDbType.Bit).Value = Gun6
        cmd.Parameters.Add("@Gun7", SqlDbType.Bit).Value = Gun7
        cmd.Parameters.Add("@TarihAktif", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@Tarih0", SqlDbType.DateTime).Value = "01.01.1900"
        cmd.Parameters.Add("@Tarih1", SqlDbType.DateTime).Value = "01.01.1900"


        ' Any error shows a fixed message, and the Sub returns normally either way. Finally closes
        ' and disposes the connection and command in every case.
        Try
            con.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("Kapi hata")
        Finally
            con.Close()
            con.Dispose()
            cmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Copies departments from the source file into EACS_73 and skips names that already exist
    ''' there. Each insert goes through DepartmenKaydet on its own connection.
    ''' </summary>
    Private Sub DepartmentAktar()
        Dim path As String
        Dim AccessConnection As OleDbConnection
        Dim AccessDataAdapter As OleDbDataAdapter
        Dim Departman As String
        Dim Password As String
        Dim code As Boolean
        Dim Ds As DataSet
        path = TextBox1.Text
        ' Mode=Read opens the Access file read-only. The Jet 4.0 OLE DB provider is a 32-bit
        ' component, so this connection opens only in a 32-bit process.
        AccessConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & path & ";Mode=Read;Persist Security Info=False;Jet OLEDB:Database Password=3")
        ' The source row named TUM DEPARTMANLAR is left out of the copy.
        AccessDataAdapter = New OleDbDataAdapter("Select * from Departments where department<>'TUM DEPARTMANLAR'", AccessConnection)

        Ds = New DataSet
        ' Fill opens and closes the Access connection itself. All matching rows are in memory
        ' before the loop starts.
        AccessDataAdapter.Fill(Ds, "Departments")
        For i = 0 To Ds.Tables(0).Rows.Count - 1
            ' Once Value reaches 100, it is reset to 0 before the next step, so the +1 below never
            ' goes past 100. For example, at 100 the next inserted department shows 1. The bar
            ' therefore cycles instead of showing overall progress.
            If ProgressBar1.Value = 100 Then ProgressBar1.Value = 0

            ' The flag is set for every source row, not only for inserted ones, so any department
            ' in the file enables the closing summary.
            DepartmanKayitVarmi = True
            Departman = Ds.Tables(0).Rows(i).Item("department")
            Password = Ds.Tables(0).Rows(i).Item("Password")
            ' The department, Password and code columns are converted without DBNull checks, so
            ' each must hold a value.
            code = Ds.Tables(0).Rows(i).Item("code")
            If DepartmanVarmi(Departman) = False Then
                ProgressBar1.Value = ProgressBar1.Value + 1
                DepartmenKaydet(Departman, Password, code)

            End If
        Next i

    End Sub

    ''' <summary>
    ''' Inserts one Departments row. An error shows a fixed message, and the loop in DepartmentAktar
    ''' continues with the next row.
    ''' </summary>
    Private Sub DepartmenKaydet(ByVal Department As String, ByVal Password As String, ByVal code As Boolean)

        Dim con As New SqlClient.SqlConnection("Server=" & AnaFormVeritabaniAdi & ";Database=EACS_73;Integrated Security=SSPI;user=sa")

        Dim cmd As New SqlClient.SqlCommand("Insert Into Departments (department,Password,code) values (@department,@Password,@code)", con)
        cmd.Parameters.Add("@department", SqlDbType.NVarChar, 50).Value = Department
        cmd.Parameters.Add("@Password", SqlDbType.NVarChar, 50).Value = Password
        cmd.Parameters.Add("@code", SqlDbType.Bit).Value = code

        Try
            con.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("Departman hata")
        Finally
            con.Close()
            con.Dispose()
            cmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Updates EACS_73 gates from the source Gates table. Gate 0 and each source gate are written
    ''' only through the UPDATE in KapiKaydet, so this never adds a gate that EACS_73 lacks.
    ''' </summary>
    Private Sub KapiAktar()
        Dim path As String
        Dim AccessConnection As OleDbConnection
        Dim AccessDataAdapter As OleDbDataAdapter
        Dim Ds As DataSet
        Dim duration As Integer
        Dim gatename As String
        Dim gateno As Integer
        path = TextBox1.Text
        ' Gate 0 is named KeyPad, with duration 1, voice off and active on. It is written before
        ' the source is read, so it is written even when the file holds no gates.
        KapiKaydet(0, "KeyPad", 1, 1, False, True)
        AccessConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & path & ";Mode=Read;Persist Security Info=False;Jet OLEDB:Database Password=3")
        AccessDataAdapter = New OleDbDataAdapter("Select * from Gates ", AccessConnection)
        Ds = New DataSet

        Dim voice As Boolean

        ' Fill loads the whole Gates table before the loop, so the Access connection is already
        ' closed while EACS_73 is being updated.
        AccessDataAdapter.Fill(Ds, "Gates")
        For i = 0 To Ds.Tables(0).Rows.Count - 1
            If ProgressBar1.Value = 100 Then ProgressBar1.Value = 0

            ' As with departments, any source gate row sets the flag, whether or not it leads to
            ' an update.
            KapiKayitVarmi = True
            gateno = Ds.Tables(0).Rows(i).Item("gateno")
            gatename = Ds.Tables(0).Rows(i).Item("name")
            duration = Ds.Tables(0).Rows(i).Item("duration")
            ' The gateno, name, duration and Voice columns are converted without DBNull checks, so
            ' each must hold a value.
            voice = Ds.Tables(0).Rows(i).Item("Voice")


            ' Only gates already present in EACS_73 are updated. For example, source gate 5
            ' changes EACS_73 only when KapiVarmi(5) finds a row there. The progress bar counts
            ' these updates only.
            If KapiVarmi(gateno) = True Then
                ProgressBar1.Value = ProgressBar1.Value + 1
                KapiKaydet(gateno, gatename, duration, 1, voice, True)

            End If
        Next i

    End Sub

    ''' <summary>
    ''' Updates the Gates row with this number. No row is added, so the gate must already exist in
    ''' EACS_73 for anything to change. The statement text always writes groupno as 1 and the sound
    ''' file Ornek1.wav. An error shows "Kapi hata", and Exit Sub still runs the Finally block.
    ''' </summary>
    Private Sub KapiKaydet(ByVal gateno As Integer, ByVal gatename As String, ByVal duration As Integer, ByVal groupno As Integer, ByVal voice As Boolean, ByVal active As Boolean)
        Dim con As New SqlClient.SqlConnection("Server=" & AnaFormVeritabaniAdi & ";Database=EACS_73;Integrated Security=SSPI;user=sa")
        ' The name column is bracketed in the statement, and the row is matched on gateno alone.
        Dim cmd As New SqlClient.SqlCommand("Update Gates set [name]=@name,duration=@duration,groupno=1,Voice=@Voice,active=@active,sesdosyaismi=@sesdosyaismi Where gateno=@gateno ", con)
        cmd.Parameters.Add("@gateno", SqlDbType.Int).Value = gateno
        cmd.Parameters.Add("@name", SqlDbType.NVarChar, 150).Value = gatename
        cmd.Parameters.Add("@duration", SqlDbType.Int).Value = duration
        cmd.Parameters.Add("@Voice", SqlDbType.Bit).Value = voice
        cmd.Parameters.Add("@active", SqlDbType.Bit).Value = active
        cmd.Parameters.Add("@sesdosyaismi", SqlDbType.NVarChar, 255).Value = "Ornek1.wav"

        Try
            con.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("Kapi hata")
            Exit Sub
        Finally
            con.Close()
            con.Dispose()
            cmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Loads the whole source Personnels table in one Fill and enables Timer1, which does the
    ''' per-row work.
    ''' </summary>
    Private Sub PersonnelAktar()

        Dim path As String
        path = TextBox1.Text
        Dim AccessConnection As OleDbConnection
        Dim AccessDataAdapter As OleDbDataAdapter
        Dim Ds As DataSet

        ' Uses the same read-only Jet connection string as KapiAktar and DepartmentAktar, built
        ' from the path in TextBox1.
        AccessConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & path & ";Mode=Read;Persist Security Info=False;Jet OLEDB:Database Password=3")
        AccessDataAdapter = New OleDbDataAdapter("Select * from Personnels", AccessConnection)
        Ds = New DataSet
        AccessDataAdapter.Fill(Ds, "Personnels")
        ' When the table has rows, the cursor and count are reset and dsPers takes the new
        ' DataSet. With no rows, index, PersonelKayitSayisi and dsPers keep their earlier values
        ' (0, 0 and an empty DataSet on a first run), so the first tick finds index equal to the
        ' count.
        If Ds.Tables(0).Rows.Count > 0 Then
            index = 0
            PersonelKayitSayisi = Ds.Tables(0).Rows.Count
            dsPers = Ds
        End If
        ' Timer1 is enabled in both cases, so the summary check runs even when the table is empty.
        Timer1.Enabled = True


    End Sub
    ''' <summary>
    ''' Inserts one Personnels row. The source supplies the fields up to gate46/motion46, and
    ''' everything after that is fixed here. gate0 and the gates and motions 47 to 99 are 1. The
    ''' identity and contact extras are empty strings. Column1 and Column8 are 0, and the dates are
    ''' 1 January 1900. Voice is off, and the sound file is Ornek1.wav. Returns True once the row
    ''' is in.
    ''' </summary>
    Private Function PersonelKaydet(ByVal persid As Double, ByVal persih As String, ByVal persid1 As Double, ByVal persid2 As Double, ByVal persid3 As Double, ByVal persid4 As Double, ByVal hexadecimal As Boolean, ByVal name As String, ByVal surname As String, ByVal department As String, ByVal address As String, ByVal phone As String, ByVal mobil As String, ByVal access As Integer, ByVal credit As Integer, ByVal time As Boolean, ByVal time1 As String, ByVal time2 As String, ByVal time3 As String, ByVal time4 As String, ByVal time5 As String, ByVal time6 As String, ByVal time7 As String, ByVal time8 As String, ByVal sifre1 As Integer, ByVal sifre2 As Integer, ByVal apb As Boolean, ByVal state As Integer, ByVal picture As String, ByVal gate1 As Boolean, ByVal motion1 As Boolean, ByVal gate2 As Boolean, ByVal motion2 As Boolean, ByVal gate3 As Boolean, ByVal motion3 As Boolean, ByVal gate4 As Boolean, ByVal motion4 As Boolean, ByVal gate5 As Boolean, ByVal motion5 As Boolean, ByVal gate6 As Boolean, ByVal motion6 As Boolean, ByVal gate7 As Boolean, ByVal motion7 As Boolean, ByVal gate8 As Boolean, ByVal motion8 As Boolean, ByVal gate9 As Boolean, ByVal motion9 As Boolean, ByVal gate10 As Boolean, ByVal motion10 As Boolean, ByVal gate11 As Boolean, ByVal motion11 As Boolean, ByVal gate12 As Boolean, ByVal motion12 As Boolean, ByVal gate13 As Boolean, ByVal motion13 As Boolean, ByVal gate14 As Boolean, ByVal motion14 As Boolean, ByVal gate15 As Boolean, ByVal motion15 As Boolean, ByVal gate16 As Boolean, ByVal motion16 As Boolean, ByVal gate17 As Boolean, ByVal motion17 As Boolean, ByVal gate18 As Boolean, ByVal motion18 As Boolean, ByVal gate19 As Boolean, ByVal motion19 As Boolean, ByVal gate20 As Boolean, ByVal motion20 As Boolean, ByVal gate21 As Boolean, ByVal motion21 As Boolean, ByVal gate22 As Boolean, ByVal motion22 As Boolean, ByVal gate23 As Boolean, ByVal motion23 As Boolean, ByVal gate24 As Boolean, ByVal motion24 As Boolean, ByVal gate25 As Boolean, ByVal motion25 As Boolean, ByVal gate26 As Boolean, ByVal motion26 As Boolean, ByVal gate27 As Boolean, ByVal motion27 As Boolean, ByVal gate28 As Boolean, ByVal motion28 As Boolean, ByVal gate29 As Boolean, ByVal motion29 As Boolean, ByVal gate30 As Boolean, ByVal motion30 As Boolean, ByVal gate31 As Boolean, ByVal motion31 As Boolean, ByVal gate32 As Boolean, ByVal motion32 As Boolean, ByVal gate33 As Boolean, ByVal motion33 As Boolean, ByVal gate34 As Boolean, ByVal motion34 As Boolean, ByVal gate35 As Boolean, ByVal motion35 As Boolean, ByVal gate36 As Boolean, ByVal motion36 As Boolean, ByVal gate37 As Boolean, ByVal motion37 As Boolean, ByVal gate38 As Boolean, ByVal motion38 As Boolean, ByVal gate39 As Boolean, ByVal motion39 As Boolean, ByVal gate40 As Boolean, ByVal motion40 As Boolean, ByVal gate41 As Boolean, ByVal motion41 As Boolean, ByVal gate42 As Boolean, ByVal motion42 As Boolean, ByVal gate43 As Boolean, ByVal motion43 As Boolean, ByVal gate44 As Boolean, ByVal motion44 As Boolean, ByVal gate45 As Boolean, ByVal motion45 As Boolean, ByVal gate46 As Boolean, ByVal motion46 As Boolean) As Boolean
        ' The result starts False, so any exception before the insert completes leaves it False.
        PersonelKaydet = False
        Dim con As New SqlClient.SqlConnection("Server=" & AnaFormVeritabaniAdi & ";Database=EACS_73;Integrated Security=SSPI;user=sa")

        ' The column list and the values list match by position and must stay aligned one to one.
        ' This includes the motion93/gate93, motion94/gate94 and motion95/gate95 pairs, which are
        ' listed motion first in both lists. gate0 gets the literal 1 in the values list instead
        ' of a parameter.
        Dim cmd As New SqlClient.SqlCommand("Insert Into Personnels (persid,persih,persid1,persid2,persid3,persid4,hexadecimal,[name],surname " & _
                        ",department " & _
                        ",address " & _
                        ",phone " & _
                        ",mobil ,access,credit,[time],time1,time2,time3,time4,time5,time6,time7,time8,sifre1,sifre2,apb,state,picture,gate0,gate1,motion1" & _
                        ",gate2, motion2" & _
                        ",gate3, motion3" & _
                        ",gate4, motion4" & _
                        ",gate5, motion5" & _
                        ",gate6, motion6" & _
                        ",gate7, motion7" & _
                        ",gate8, motion8" & _
                        ",gate9,motion9,gate10,motion10,gate11, motion11" & _
                        ",gate12, motion12" & _
                        ",gate13, motion13" & _
                        ",gate14, motion14" & _
                        ",gate15, motion15" & _
                        ",gate16, motion16" & _
                        ",gate17, motion17" & _
                        ",gate18, motion18" & _
                        ",gate19, motion19" & _
                        ",gate20, motion20" & _
                        ",gate21, motion21" & _
                        ",gate22, motion22" & _
                        ",gate23, motion23" & _
                        ",gate24, motion24" & _
                        ",gate25, motion25" & _
                        ",gate26, motion26" & _
                        ",gate27, motion27" & _
                        ",gate28, motion28" & _
                        ",gate29, motion29" & _
                        ",gate30, motion30" & _
                        ",gate31, motion31" & _
                        ",gate32, motion32" & _
                        ",gate33, motion33" & _
                        ",gate34, motion34" & _
                        ",gate35, motion35" & _
                        ", gate36,motion36" & _
                        ",gate37, motion37" & _
                        ",gate38, motion38" & _
                        ",gate39, motion39" & _
                        ",gate40, motion40" & _
                        ",gate41, motion41" & _
                        ",gate42, motion42" & _
                        ",gate43, motion43" & _
                        ",gate44, motion44" & _
                        ",gate45, motion45" & _
                        ",gate46,motion46" & _
                        ",gate47, motion47" & _
                        ",gate48, motion48,gate49, motion49" & _
                        ",gate50, motion50,gate51, motion51" & _
                        ",gate52, motion52" & _
                        ",gate53, motion53" & _
                        ",gate54, motion54" & _
                        ",gate55, motion55, gate56, motion56" & _
                        ",gate57, motion57" & _
                        ",gate58, motion58" & _
                        ",gate59, motion59" & _
                        ",gate60, motion60" & _
                        ",gate61, motion61" & _
                        ",gate62, motion62" & _
                        ",gate63, motion63" & _
                        ",gate64, motion64, gate65, motion65" & _
                        ",gate66, motion66" & _
                        ",gate67, motion67" & _
                        ",gate68, motion68" & _
                        ",gate69, motion69" & _
                        ",gate70, motion70" & _
                        ",gate71, motion71" & _
                        ",gate72, motion72" & _
                        ",gate73, motion73" & _
                        ",gate74, motion74" & _
                        ",gate75, motion75" & _
                        ",gate76, motion76" & _
                        ",gate77, motion77" & _
                        ",gate78, motion78" & _
                        ",gate79, motion79" & _
                        ",gate80, motion80" & _
                        ",gate81, motion81" & _
                        ",gate82, motion82" & _
                        ",gate83, motion83" & _
                        ",gate84, motion84" & _
                        ",gate85, motion85" & _
                        ",gate86, motion86" & _
                        ",gate87, motion87" & _
                        ",gate88, motion88" & _
                        ",gate89, motion89" & _
                        ",gate90, motion90" & _
                        ",gate91, motion91" & _
                        ",gate92, motion92" & _
                        ",motion93,gate93, motion94,gate94, motion95,gate95, gate96, motion96" & _
                        ",gate97, motion97" & _
                        ",gate98,motion98,gate99,motion99" & _
                        ",PlakaNo,IdentityNo,IdentitySeri,Identity_Seri_No,MotherName,FatherName,School,BirthPlace,BirthDate,MaritarStatus,BloodGroup,Country,County,PostalCode,E_Mail,SSK,Note,Column1,Column2,Column3,Column4,Column5,Column6,Column7,Column8,voice,sesdosyaismi" & _
                        ") values (@persid,@persih,@persid1,@persid2,@persid3,@persid4,@hexadecimal,@name,@surname,@department,@address,@phone,@mobil,@access,@credit,@time,@time1,@time2,@time3,@time4,@time5,@time6,@time7,@time8,@sifre1,@sifre2,@apb,@state,@picture,1,@gate1,@motion1,@gate2,@motion2,@gate3,@motion3,@gate4,@motion4,@gate5,@motion5,@gate6,@motion6,@gate7,@motion7,@gate8,@motion8,@gate9,@motion9,@gate10,@motion10,@gate11,@motion11,@gate12,@motion12,@gate13,@motion13,@gate14,@motion14,@gate15,@motion15,@gate16,@motion16,@gate17,@motion17,@gate18,@motion18,@gate19,@motion19,@gate20,@motion20,@gate21,@motion21,@gate22,@motion22,@gate23,@motion23,@gate24,@motion24,@gate25,@motion25,@gate26,@motion26,@gate27,@motion27,@gate28,@motion28,@gate29,@motion29,@gate30,@motion30,@gate31,@motion31,@gate32,@motion32,@gate33,@motion33,@gate34,@motion34,@gate35,@motion35,@gate36,@motion36,@gate37,@motion37,@gate38,@motion38,@gate39,@motion39,@gate40,@motion40,@gate41,@motion41,@gate42,@motion42,@gate43,@motion43,@gate44,@motion44,@gate45,@motion45,@gate46,@motion46,@gate47,@motion47,@gate48,@motion48,@gate49,@motion49,@gate50,@motion50,@gate51,@motion51,@gate52,@motion52,@gate53,@motion53,@gate54,@motion54,@gate55,@motion55,@gate56,@motion56,@gate57,@motion57,@gate58,@motion58,@gate59,@motion59,@gate60,@motion60,@gate61,@motion61,@gate62,@motion62,@gate63,@motion63,@gate64,@motion64,@gate65,@motion65,@gate66,@motion66,@gate67,@motion67,@gate68,@motion68,@gate69,@motion69,@gate70,@motion70,@gate71,@motion71,@gate72,@motion72,@gate73,@motion73,@gate74,@motion74,@gate75,@motion75,@gate76,@motion76,@gate77,@motion77,@gate78,@motion78,@gate79,@motion79,@gate80,@motion80,@gate81,@motion81,@gate82,@motion82,@gate83,@motion83,@gate84,@motion84,@gate85,@motion85,@gate86,@motion86,@gate87,@motion87,@gate88,@motion88,@gate89,@motion89,@gate90,@motion90,@gate91,@motion91,@gate92,@motion92,@motion93,@gate93,@motion94,@gate94,@motion95,@gate95,@gate96,@motion96,@gate97,@motion97,@gate98,@motion98,@gate99,@motion99,@PlakaNo,@IdentityNo,@IdentitySeri,@Identity_Seri_No,@MotherName,@FatherName,@School,@BirthPlace,@BirthDate,@MaritarStatus,@BloodGroup,@Country,@County,@PostalCode,@E_Mail,@SSK,@Note,@Column1,@Column2,@Column3,@Column4,@Column5,@Column6,@Column7,@Column8,@voice,@sesdosyaismi)", con)
        ' SqlClient binds parameters by name, so these Add calls need not follow the column order.
        ' Every @name in the statement must still be added, or the command fails when it runs.
        cmd.Parameters.Add("@persid", SqlDbType.BigInt).Value = persid
        cmd.Parameters.Add("@persih", SqlDbType.NVarChar, 50).Value = persih
        cmd.Parameters.Add("@persid1", SqlDbType.BigInt).Value = persid1
        cmd.Parameters.Add("@persid2", SqlDbType.BigInt).Value = persid2
        cmd.Parameters.Add("@persid3", SqlDbType.BigInt).Value = persid3
        cmd.Parameters.Add("@persid4", SqlDbType.BigInt).Value = persid4
        cmd.Parameters.Add("@hexadecimal", SqlDbType.Bit).Value = hexadecimal
        cmd.Parameters.Add("@name", SqlDbType.NVarChar, 50).Value = name
        cmd.Parameters.Add("@surname", SqlDbType.NVarChar, 50).Value = surname
        cmd.Parameters.Add("@department", SqlDbType.NVarChar, 50).Value = department
        cmd.Parameters.Add("@address", SqlDbType.NVarChar, 255).Value = address
        cmd.Parameters.Add("@phone", SqlDbType.NVarChar, 50).Value = phone
        cmd.Parameters.Add("@mobil", SqlDbType.NVarChar, 50).Value = mobil
        cmd.Parameters.Add("@access", SqlDbType.Int).Value = access
        cmd.Parameters.Add("@credit", SqlDbType.Int).Value = credit
        cmd.Parameters.Add("@time", SqlDbType.Bit).Value = time
        cmd.Parameters.Add("@time1", SqlDbType.DateTime).Value = "01.01.1900"
        cmd.Parameters.Add("@time2", SqlDbType.DateTime).Value = "01.01.1900"
        cmd.Parameters.Add("@time3", SqlDbType.DateTime).Value = "01.01.1900"
        cmd.Parameters.Add("@time4", SqlDbType.DateTime).Value = "01.01.1900"
        cmd.Parameters.Add("@time5", SqlDbType.DateTime).Value = "01.01.1900"
        cmd.Parameters.Add("@time6", SqlDbType.DateTime).Value = "01.01.1900"
        cmd.Parameters.Add("@time7", SqlDbType.DateTime).Value = "01.01.1900"
        cmd.Parameters.Add("@time8", SqlDbType.DateTime).Value = "01.01.1900"
        cmd.Parameters.Add("@sifre1", SqlDbType.Int).Value = sifre1
        cmd.Parameters.Add("@sifre2", SqlDbType.Int).Value = sifre2
        cmd.Parameters.Add("@apb", SqlDbType.Bit).Value = apb
        cmd.Parameters.Add("@state", SqlDbType.Int).Value = state
        ' Picture paths up to 500 characters are declared, much longer than the other text fields.
        cmd.Parameters.Add("@picture", SqlDbType.NVarChar, 500).Value = picture
        cmd.Parameters.Add("@gate1", SqlDbType.Bit).Value = gate1
        cmd.Parameters.Add("@motion1", SqlDbType.Bit).Value = motion1
        cmd.Parameters.Add("@gate2", SqlDbType.Bit).Value = gate2
        cmd.Parameters.Add("@motion2", SqlDbType.Bit).Value = motion2
        cmd.Parameters.Add("@gate3", SqlDbType.Bit).Value = gate3
        cmd.Parameters.Add("@motion3", SqlDbType.Bit).Value = motion3
        cmd.Parameters.Add("@gate4", SqlDbType.Bit).Value = gate4
        cmd.Parameters.Add("@motion4", SqlDbType.Bit).Value = motion4
        cmd.Parameters.Add("@gate5", SqlDbType.Bit).Value = gate5
        cmd.Parameters.Add("@motion5", SqlDbType.Bit).Value = motion5
        cmd.Parameters.Add("@gate6", SqlDbType.Bit).Value = gate6
        cmd.Parameters.Add("@motion6", SqlDbType.Bit).Value = motion6
        cmd.Parameters.Add("@gate7", SqlDbType.Bit).Value = gate7
        cmd.Parameters.Add("@motion7", SqlDbType.Bit).Value = motion7
        cmd.Parameters.Add("@gate8", SqlDbType.Bit).Value = gate8
        cmd.Parameters.Add("@motion8", SqlDbType.Bit).Value = motion8
        cmd.Parameters.Add("@gate9", SqlDbType.Bit).Value = gate9
        cmd.Parameters.Add("@motion9", SqlDbType.Bit).Value = motion9
        cmd.Parameters.Add("@gate10", SqlDbType.Bit).Value = gate10
        cmd.Parameters.Add("@motion10", SqlDbType.Bit).Value = motion10
        cmd.Parameters.Add("@gate11", SqlDbType.Bit).Value = gate11
        cmd.Parameters.Add("@motion11", SqlDbType.Bit).Value = motion11
        cmd.Parameters.Add("@gate12", SqlDbType.Bit).Value = gate12
        cmd.Parameters.Add("@motion12", SqlDbType.Bit).Value = motion12
        cmd.Parameters.Add("@gate13", SqlDbType.Bit).Value = gate13
        cmd.Parameters.Add("@motion13", SqlDbType.Bit).Value = motion13
        cmd.Parameters.Add("@gate14", SqlDbType.Bit).Value = gate14
        cmd.Parameters.Add("@motion14", SqlDbType.Bit).Value = motion14
        cmd.Parameters.Add("@gate15", SqlDbType.Bit).Value = gate15
        cmd.Parameters.Add("@motion15", SqlDbType.Bit).Value = motion15
        cmd.Parameters.Add("@gate16", SqlDbType.Bit).Value = gate16
        cmd.Parameters.Add("@motion16", SqlDbType.Bit).Value = motion16
        cmd.Parameters.Add("@gate17", SqlDbType.Bit).Value = gate17
        cmd.Parameters.Add("@motion17", SqlDbType.Bit).Value = motion17
        cmd.Parameters.Add("@gate18", SqlDbType.Bit).Value = gate18
        cmd.Parameters.Add("@motion18", SqlDbType.Bit).Value = motion18
        cmd.Parameters.Add("@gate19", SqlDbType.Bit).Value = gate19
        cmd.Parameters.Add("@motion19", SqlDbType.Bit).Value = motion19
        cmd.Parameters.Add("@gate20", SqlDbType.Bit).Value = gate20
        cmd.Parameters.Add("@motion20", SqlDbType.Bit).Value = motion20
        cmd.Parameters.Add("@gate21", SqlDbType.Bit).Value = gate21
        cmd.Parameters.Add("@motion21", SqlDbType.Bit).Value = motion21
        cmd.Parameters.Add("@gate22", SqlDbType.Bit).Value = gate22
        cmd.Parameters.Add("@motion22", SqlDbType.Bit).Value = motion22
        cmd.Parameters.Add("@gate23", SqlDbType.Bit).Value = gate23
        cmd.Parameters.Add("@motion23", SqlDbType.Bit).Value = motion23
        cmd.Parameters.Add("@gate24", SqlDbType.Bit).Value = gate24
        cmd.Parameters.Add("@motion24", SqlDbType.Bit).Value = motion24
        cmd.Parameters.Add("@gate25", SqlDbType.Bit).Value = gate25
        cmd.Parameters.Add("@motion25", SqlDbType.Bit).Value = motion25
        cmd.Parameters.Add("@gate26", SqlDbType.Bit).Value = gate26
        cmd.Parameters.Add("@motion26", SqlDbType.Bit).Value = motion26
        cmd.Parameters.Add("@gate27", SqlDbType.Bit).Value = gate27
        cmd.Parameters.Add("@motion27", SqlDbType.Bit).Value = motion27
        cmd.Parameters.Add("@gate28", SqlDbType.Bit).Value = gate28
        cmd.Parameters.Add("@motion28", SqlDbType.Bit).Value = motion28
        cmd.Parameters.Add("@gate29", SqlDbType.Bit).Value = gate29
        cmd.Parameters.Add("@motion29", SqlDbType.Bit).Value = motion29
        cmd.Parameters.Add("@gate30", SqlDbType.Bit).Value = gate30
        cmd.Parameters.Add("@motion30", SqlDbType.Bit).Value = motion30
        cmd.Parameters.Add("@gate31", SqlDbType.Bit).Value = gate31
        cmd.Parameters.Add("@motion31", SqlDbType.Bit).Value = motion31
        cmd.Parameters.Add("@gate32", SqlDbType.Bit).Value = gate32
        cmd.Parameters.Add("@motion32", SqlDbType.Bit).Value = motion32
        cmd.Parameters.Add("@gate33", SqlDbType.Bit).Value = gate33
        cmd.Parameters.Add("@motion33", SqlDbType.Bit).Value = motion33
        cmd.Parameters.Add("@gate34", SqlDbType.Bit).Value = gate34
        cmd.Parameters.Add("@motion34", SqlDbType.Bit).Value = motion34
        cmd.Parameters.Add("@gate35", SqlDbType.Bit).Value = gate35
        cmd.Parameters.Add("@motion35", SqlDbType.Bit).Value = motion35
        cmd.Parameters.Add("@gate36", SqlDbType.Bit).Value = gate36
        cmd.Parameters.Add("@motion36", SqlDbType.Bit).Value = motion36
        cmd.Parameters.Add("@gate37", SqlDbType.Bit).Value = gate37
        cmd.Parameters.Add("@motion37", SqlDbType.Bit).Value = motion37
        cmd.Parameters.Add("@gate38", SqlDbType.Bit).Value = gate38
        cmd.Parameters.Add("@motion38", SqlDbType.Bit).Value = motion38
        cmd.Parameters.Add("@gate39", SqlDbType.Bit).Value = gate39
        cmd.Parameters.Add("@motion39", SqlDbType.Bit).Value = motion39
        cmd.Parameters.Add("@gate40", SqlDbType.Bit).Value = gate40
        cmd.Parameters.Add("@motion40", SqlDbType.Bit).Value = motion40
        cmd.Parameters.Add("@gate41", SqlDbType.Bit).Value = gate41
        cmd.Parameters.Add("@motion41", SqlDbType.Bit).Value = motion41
        cmd.Parameters.Add("@gate42", SqlDbType.Bit).Value = gate42
        cmd.Parameters.Add("@motion42", SqlDbType.Bit).Value = motion42
        cmd.Parameters.Add("@gate43", SqlDbType.Bit).Value = gate43
        cmd.Parameters.Add("@motion43", SqlDbType.Bit).Value = motion43
        cmd.Parameters.Add("@gate44", SqlDbType.Bit).Value = gate44
        cmd.Parameters.Add("@motion44", SqlDbType.Bit).Value = motion44
        cmd.Parameters.Add("@gate45", SqlDbType.Bit).Value = gate45
        cmd.Parameters.Add("@motion45", SqlDbType.Bit).Value = motion45
        cmd.Parameters.Add("@gate46", SqlDbType.Bit).Value = gate46
        cmd.Parameters.Add("@motion46", SqlDbType.Bit).Value = motion46
        cmd.Parameters.Add("@gate47", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion47", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate48", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion48", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate49", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion49", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate50", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion50", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate51", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion51", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate52", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion52", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate53", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion53", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate54", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion54", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate55", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion55", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate56", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion56", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate57", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion57", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate58", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion58", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate59", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion59", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate60", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion60", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate61", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion61", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate62", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion62", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate63", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion63", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate64", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion64", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate65", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion65", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate66", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion66", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate67", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion67", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate68", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion68", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate69", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion69", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate70", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion70", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate71", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion71", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate72", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion72", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate73", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion73", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate74", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion74", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate75", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion75", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate76", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion76", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate77", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion77", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate78", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion78", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate79", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion79", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate80", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion80", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate81", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion81", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate82", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion82", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate83", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion83", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate84", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion84", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate85", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion85", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate86", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion86", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate87", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion87", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate88", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion88", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate89", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion89", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate90", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion90", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate91", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion91", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate92", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion92", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion93", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate93", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion94", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate94", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion95", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate95", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate96", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion96", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate97", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion97", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate98", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion98", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@gate99", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@motion99", SqlDbType.Bit).Value = 1
        cmd.Parameters.Add("@PlakaNo", SqlDbType.NVarChar, 50).Value = ""
        cmd.Parameters.Add("@IdentityNo", SqlDbType.NVarChar, 50).Value = ""
        cmd.Parameters.Add("@IdentitySeri", SqlDbType.NVarChar, 50).Value = ""
        cmd.Parameters.Add("@Identity_Seri_No", SqlDbType.NVarChar, 50).Value = ""
        cmd.Parameters.Add("@MotherName", SqlDbType.NVarChar, 100).Value = ""
        cmd.Parameters.Add("@FatherName", SqlDbType.NVarChar, 100).Value = ""
        cmd.Parameters.Add("@BirthPlace", SqlDbType.NVarChar, 50).Value = ""
        cmd.Parameters.Add("@BirthDate", SqlDbType.SmallDateTime).Value = "01.01.1900"
        cmd.Parameters.Add("@MaritarStatus", SqlDbType.NVarChar, 50).Value = ""
        cmd.Parameters.Add("@BloodGroup", SqlDbType.NVarChar, 50).Value = ""
        cmd.Parameters.Add("@Country", SqlDbType.NVarChar, 50).Value = ""
        cmd.Parameters.Add("@County", SqlDbType.NVarChar, 50).Value = ""
        cmd.Parameters.Add("@PostalCode", SqlDbType.NVarChar, 50).Value = ""
        cmd.Parameters.Add("@E_Mail", SqlDbType.NVarChar, 255).Value = ""
        cmd.Parameters.Add("@SSK", SqlDbType.NVarChar, 50).Value = ""
        cmd.Parameters.Add("@School", SqlDbType.NVarChar, 50).Value = ""
        cmd.Parameters.Add("@Note", SqlDbType.NVarChar, 2000).Value = ""
        ' Column1 goes in as BigInt 0 and Column8 as Int 0. Column2 to Column5 are empty strings,
        ' and Column6 and Column7 take the fixed date text.
        cmd.Parameters.Add("@Column1", SqlDbType.BigInt).Value = 0
        cmd.Parameters.Add("@Column2", SqlDbType.NVarChar, 150).Value = ""
        cmd.Parameters.Add("@Column3", SqlDbType.NVarChar, 150).Value = ""
        cmd.Parameters.Add("@Column4", SqlDbType.NVarChar, 150).Value = ""
        cmd.Parameters.Add("@Column5", SqlDbType.NVarChar, 150).Value = ""
        cmd.Parameters.Add("@Column6", SqlDbType.DateTime).Value = "01.01.1900"
        cmd.Parameters.Add("@Column7", SqlDbType.DateTime).Value = "01.01.1900"
        cmd.Parameters.Add("@Column8", SqlDbType.Int).Value = 0
        cmd.Parameters.Add("@voice", SqlDbType.Bit).Value = False
        cmd.Parameters.Add("@sesdosyaismi", SqlDbType.NVarChar, 255).Value = "Ornek1.wav"

        Try
            con.Open()
            cmd.ExecuteNonQuery()
            ' The result becomes True only after ExecuteNonQuery returns, and Timer1_Tick writes
            ' the four dependent rows only in that case.
            PersonelKaydet = True
        Catch ex As Exception
            ' The error is shown and not rethrown. False keeps Timer1_Tick from the follow-up
            ' records for this person.
            MessageBox.Show(ex.Message)
        Finally
            con.Close()
            con.Dispose()
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Checks sys.databases in master for a database named EACS_73, first under the current server
    ''' name and then, if that fails, under the default local instance ".". A connection error
    ''' counts the same as finding no row. When the first attempt fails, AnaFormVeritabaniAdi is
    ''' left as "." whether or not the second succeeds, and every later helper uses that value.
    ''' </summary>
    Private Function GetVeritabaniVarmi() As Boolean

        Dim con As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim reader As SqlClient.SqlDataReader
        GetVeritabaniVarmi = False

        ' The check connects to the master database, so it works before EACS_73 is known to exist.
        con = New SqlClient.SqlConnection("Server=" & AnaFormVeritabaniAdi & ";Database=Master;Integrated Security=SSPI;user=sa")
        cmd = New SqlClient.SqlCommand("select * from sys.databases where name='EACS_73'", con)

        Try
            con.Open()

            reader = cmd.ExecuteReader

            ' The loop only records that a row came back. Any row means the database exists, and
            ' its columns are never read.
            Do While reader.Read = True
                GetVeritabaniVarmi = True
            Loop

        Catch ex As Exception
            GetVeritabaniVarmi = False
        Finally
            con.Close()
            con.Dispose()
            cmd.Dispose()
        End Try
        ' Example: a SQLEXPRESS key is present, but EACS_73 is on the default instance. The first
        ' query on .\SQLEXPRESS finds no row, this retry on "." finds it, and the rest of the
        ' import writes to the default instance.
        If GetVeritabaniVarmi = False Then
            AnaFormVeritabaniAdi = "."
            con = New SqlClient.SqlConnection("Server=" & AnaFormVeritabaniAdi & ";Database=Master;Integrated Security=SSPI;user=sa")
            cmd = New SqlClient.SqlCommand("select * from sys.databases where name='EACS_73'", con)
            Try
                con.Open()

                reader = cmd.ExecuteReader

                Do While reader.Read = True
                    GetVeritabaniVarmi = True
                Loop

            Catch ex As Exception
                GetVeritabaniVarmi = False
            Finally
                con.Close()
                con.Dispose()
                cmd.Dispose()
            End Try
        End If

        ' The function's name doubles as its result variable, so this returns whatever the last
        ' attempt stored there.
        Return GetVeritabaniVarmi

    End Function

    ''' <summary>
    ''' Lets the user pick the source .mdb file. The dialog result is not examined; on Cancel,
    ''' FileName is empty, which Button3_Click then rejects with a warning.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim dlg As New OpenFileDialog
        ' The filter text is both the visible description and the pattern, so only .mdb files are
        ' listed.
        dlg.Filter = "*.mdb | *.mdb"

        dlg.ShowDialog()
        TextBox1.Text = dlg.FileName

    End Sub

    ''' <summary>
    ''' Setting index 1 raises ComboBox1_SelectedIndexChanged, which sets Language to 1 and applies
    ''' the Turkish captions. Turkish is therefore the starting language.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ComboBox1.SelectedIndex = 1
    End Sub


    ''' <summary>
    ''' Inserts an empty Mesaj row for the person. It carries the date of the run, with okundu and
    ''' tekrar both 0.
    ''' </summary>
    Private Sub MesajSave(ByVal Persid As Double)
        ' Converting Now.ToShortDateString back to a Date drops the time of day and leaves
        ' midnight of the current day.
        Dim dTarih As Date = Now.ToShortDateString

        Dim con As New SqlClient.SqlConnection("Server=" & AnaFormVeritabaniAdi & ";Database=EACS_73;Integrated Security=SSPI;user=sa")

        ' tarih and saat both receive the same date formatted as yyyyMMdd, an eight-digit
        ' year-month-day text placed as a literal in the SQL. Only persid is a parameter.
        Dim cmd As New SqlClient.SqlCommand("Insert Into Mesaj (persid,pers,department,tarih,saat,mesaj,okundu,tekrar) " & _
            " values (@persid,'','','" & Format(dTarih, "yyyyMMdd") & "','" & Format(dTarih, "yyyyMMdd") & "','',0,0)", con)

        cmd.Parameters.Add("@persid", SqlDbType.BigInt).Value = Persid

        ' A failed insert leaves no message row, and its error is shown.
        Try
            con.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            con.Close()
            ' ClearAllPools empties every SqlClient connection pool, so each later Open builds a
            ' new physical connection. The other per-person helpers do the same after each insert.
            SqlClient.SqlConnection.ClearAllPools()
            con.Dispose()
            cmd.Dispose()
        End Try

    End Sub


    ''' <summary>
    ''' Processes one source person per tick. Once the cursor has passed the last row, it instead
    ''' stops the timer and shows the summary. Working in ticks returns control to the message loop
    ''' between persons, so the label and progress bar update during a long import.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim ind As Integer
        ' ind holds this tick's row number. index is advanced only at the end of the Else branch.
        ind = index

        ' Reached on the tick after the last row, when index equals the row count. With an empty
        ' Personnels table both are 0, so the first tick gives the summary.
        If index = PersonelKayitSayisi Then
            Timer1.Enabled = False

            ' The summary and Me.Close run only if a flag is set. If the source yielded no gates,
            ' departments or persons, the timer stops and the form stays open, with Button1 and
            ' Button3 still disabled by Button3_Click.
            If PersonelKayitVarmi Or KapiKayitVarmi Or DepartmanKayitVarmi Or KapiSaatKayitVarmi Then
                ' The bar is filled just before the message, whatever cycle it was in.
                ProgressBar1.Value = 100
                If ComboBox1.SelectedIndex = 0 Then
                    ' kayitedilenindex counts successful inserts only. Persons skipped because
                    ' they were already present are not counted.
                    MessageBox.Show(kayitedilenindex & "Personnels Transfered Database.", "INFORMATION", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf ComboBox1.SelectedIndex = 1 Then
                    MessageBox.Show(kayitedilenindex & " Personel Veri Tabanına Aktarıldı.", "BİLGİ", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf ComboBox1.SelectedIndex = 2 Then
                    MessageBox.Show(kayitedilenindex & " Personel Veri Tabanına Aktarıldı.", "BİLGİ", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                ' Closing the form ends the run once the summary has been acknowledged.
                Me.Close()
            End If

        Else

            ' Same wraparound as in the gate and department loops: the bar returns to 0 after
            ' reaching 100.
            If ProgressBar1.Value = 100 Then ProgressBar1.Value = 0

            PersonelKayitVarmi = True
            ' The persid columns, name and surname are converted without DBNull checks, so they
            ' must hold values in every source row.
            persid = dsPers.Tables(0).Rows(ind).Item("persid")
            persih = dsPers.Tables(0).Rows(ind).Item("persih")
            persid1 = dsPers.Tables(0).Rows(ind).Item("persid1")
            persid2 = dsPers.Tables(0).Rows(ind).Item("persid2")
            persid3 = dsPers.Tables(0).Rows(ind).Item("persid3")
            persid4 = dsPers.Tables(0).Rows(ind).Item("persid4")
            hexadecimal = False

            personName = dsPers.Tables(0).Rows(ind).Item("name")
            surname = dsPers.Tables(0).Rows(ind).Item("surname")


            ' A null department becomes TÜM DEPARTMANLAR.
            If dsPers.Tables(0).Rows(ind).Item("department") Is DBNull.Value Then
                department = "TÜM DEPARTMANLAR"
            Else
                department = dsPers.Tables(0).Rows(ind).Item("department")

            End If

            ' The address is built only when all three parts are present. For example, "A", "B"
            ' and "C" give "A B C", but if any one part is null the whole address is empty, even
            ' if the others hold text.
            If dsPers.Tables(0).Rows(ind).Item("address1") Is DBNull.Value Or dsPers.Tables(0).Rows(ind).Item("address2") Is DBNull.Value Or dsPers.Tables(0).Rows(ind).Item("address3") Is DBNull.Value Then
                address = ""
            Else
                address = dsPers.Tables(0).Rows(ind).Item("address1") & " " & dsPers.Tables(0).Rows(ind).Item("address2") & " " & dsPers.Tables(0).Rows(ind).Item("address3")
            End If

            ' Phone and mobile fall back to empty strings when null, as access and credit below
            ' fall back to 0.
            If dsPers.Tables(0).Rows(ind).Item("phone") Is DBNull.Value Then
                phone = ""
            Else
                phone = dsPers.Tables(0).Rows(ind).Item("phone")

            End If

            If dsPers.Tables(0).Rows(ind).Item("mobil") Is DBNull.Value Then
                mobil = ""
            Else
                mobil = dsPers.Tables(0).Rows(ind).Item("mobil")

            End If

            If dsPers.Tables(0).Rows(ind).Item("access") Is DBNull.Value Then
                access = 0
            Else
                access = dsPers.Tables(0).Rows(ind).Item("access")
            End If

            If dsPers.Tables(0).Rows(ind).Item("credit") Is DBNull.Value Then
                credit = 0
            Else
                credit = dsPers.Tables(0).Rows(ind).Item("credit")
            End If


            ' time is read unchecked. Each zaman1 to zaman8 column that is null takes the current
            ' short time text instead.
            time = dsPers.Tables(0).Rows(ind).Item("time")
            If dsPers.Tables(0).Rows(ind).Item("zaman1") Is DBNull.Value Then
                time1 = Now.ToShortTimeString
            Else
                time1 = dsPers.Tables(0).Rows(ind).Item("zaman1")
            End If

            If dsPers.Tables(0).Rows(ind).Item("zaman2") Is DBNull.Value Then
                time2 = Now.ToShortTimeString
            Else
                time2 = dsPers.Tables(0).Rows(ind).Item("zaman2")
            End If

            If dsPers.Tables(0).Rows(ind).Item("zaman3") Is DBNull.Value Then
                time3 = Now.ToShortTimeString
            Else
                time3 = dsPers.Tables(0).Rows(ind).Item("zaman3")
            End If

            If dsPers.Tables(0).Rows(ind).Item("zaman4") Is DBNull.Value Then
                time4 = Now.ToShortTimeString
            Else
                time4 = dsPers.Tables(0).Rows(ind).Item("zaman4")
            End If

            If dsPers.Tables(0).Rows(ind).Item("zaman5") Is DBNull.Value Then
                time5 = Now.ToShortTimeString
            Else
                time5 = dsPers.Tables(0).Rows(ind).Item("zaman5")
            End If

            If dsPers.Tables(0).Rows(ind).Item("zaman6") Is DBNull.Value Then
                time6 = Now.ToShortTimeString
            Else
                time6 = dsPers.Tables(0).Rows(ind).Item("zaman6")
            End If

            If dsPers.Tables(0).Rows(ind).Item("zaman7") Is DBNull.Value Then
                time7 = Now.ToShortTimeString
            Else
                time7 = dsPers.Tables(0).Rows(ind).Item("zaman7")
            End If

            If dsPers.Tables(0).Rows(ind).Item("zaman8") Is DBNull.Value Then
                time8 = Now.ToShortTimeString
            Else
                time8 = dsPers.Tables(0).Rows(ind).Item("zaman8")
            End If

            ' sifre1, sifre2 and apb are converted without null checks, so the source must hold
            ' values there.
            sifre1 = dsPers.Tables(0).Rows(ind).Item("sifre1")
            sifre2 = dsPers.Tables(0).Rows(ind).Item("sifre2")
            apb = dsPers.Tables(0).Rows(ind).Item("apb")


            If dsPers.Tables(0).Rows(ind).Item("state") Is DBNull.Value Then
                state = 0
            Else
                state = dsPers.Tables(0).Rows(ind).Item("state")
            End If

            If dsPers.Tables(0).Rows(ind).Item("picture") Is DBNull.Value Then
                picture = ""
            Else
                picture = dsPers.Tables(0).Rows(ind).Item("picture")
            End If

            ' Gate and motion flags 1 to 46 are converted to Booleans, so their source columns
            ' must not be null.
            gate1 = dsPers.Tables(0).Rows(ind).Item("gate1")
            motion1 = dsPers.Tables(0).Rows(ind).Item("motion1")

            gate2 = dsPers.Tables(0).Rows(ind).Item("gate2")
            motion2 = dsPers.Tables(0).Rows(ind).Item("motion2")

            gate3 = dsPers.Tables(0).Rows(ind).Item("gate3")
            motion3 = dsPers.Tables(0).Rows(ind).Item("motion3")

            gate4 = dsPers.Tables(0).Rows(ind).Item("gate4")
            motion4 = dsPers.Tables(0).Rows(ind).Item("motion4")

            gate5 = dsPers.Tables(0).Rows(ind).Item("gate5")
            motion5 = dsPers.Tables(0).Rows(ind).Item("motion5")

            gate6 = dsPers.Tables(0).Rows(ind).Item("gate6")
            motion6 = dsPers.Tables(0).Rows(ind).Item("motion6")

            gate7 = dsPers.Tables(0).Rows(ind).Item("gate7")
            motion7 = dsPers.Tables(0).Rows(ind).Item("motion7")

            gate8 = dsPers.Tables(0).Rows(ind).Item("gate8")
            motion8 = dsPers.Tables(0).Rows(ind).Item("motion8")

            gate9 = dsPers.Tables(0).Rows(ind).Item("gate9")
            motion9 = dsPers.Tables(0).Rows(ind).Item("motion9")

            gate10 = dsPers.Tables(0).Rows(ind).Item("gate10")
            motion10 = dsPers.Tables(0).Rows(ind).Item("motion10")

            gate11 = dsPers.Tables(0).Rows(ind).Item("gate11")
            motion11 = dsPers.Tables(0).Rows(ind).Item("motion11")

            gate12 = dsPers.Tables(0).Rows(ind).Item("gate12")
            motion12 = dsPers.Tables(0).Rows(ind).Item("motion12")

            gate13 = dsPers.Tables(0).Rows(ind).Item("gate13")
            motion13 = dsPers.Tables(0).Rows(ind).Item("motion13")

            gate14 = dsPers.Tables(0).Rows(ind).Item("gate14")
            motion14 = dsPers.Tables(0).Rows(ind).Item("motion14")

            gate15 = dsPers.Tables(0).Rows(ind).Item("gate15")
            motion15 = dsPers.Tables(0).Rows(ind).Item("motion15")

            gate16 = dsPers.Tables(0).Rows(ind).Item("gate16")
            motion16 = dsPers.Tables(0).Rows(ind).Item("motion16")

            gate17 = dsPers.Tables(0).Rows(ind).Item("gate17")
            motion17 = dsPers.Tables(0).Rows(ind).Item("motion17")

            gate18 = dsPers.Tables(0).Rows(ind).Item("gate18")
            motion18 = dsPers.Tables(0).Rows(ind).Item("motion18")

            gate19 = dsPers.Tables(0).Rows(ind).Item("gate19")
            motion19 = dsPers.Tables(0).Rows(ind).Item("motion19")

            gate20 = dsPers.Tables(0).Rows(ind).Item("gate20")
            motion20 = dsPers.Tables(0).Rows(ind).Item("motion20")

            gate21 = dsPers.Tables(0).Rows(ind).Item("gate21")
            motion21 = dsPers.Tables(0).Rows(ind).Item("motion21")

            gate22 = dsPers.Tables(0).Rows(ind).Item("gate22")
            motion22 = dsPers.Tables(0).Rows(ind).Item("motion22")

            gate23 = dsPers.Tables(0).Rows(ind).Item("gate23")
            motion23 = dsPers.Tables(0).Rows(ind).Item("motion23")

            gate24 = dsPers.Tables(0).Rows(ind).Item("gate24")
            motion24 = dsPers.Tables(0).Rows(ind).Item("motion24")

            gate25 = dsPers.Tables(0).Rows(ind).Item("gate25")
            motion25 = dsPers.Tables(0).Rows(ind).Item("motion25")

            gate26 = dsPers.Tables(0).Rows(ind).Item("gate26")
            motion26 = dsPers.Tables(0).Rows(ind).Item("motion26")

            gate27 = dsPers.Tables(0).Rows(ind).Item("gate27")
            motion27 = dsPers.Tables(0).Rows(ind).Item("motion27")

            gate28 = dsPers.Tables(0).Rows(ind).Item("gate28")
            motion28 = dsPers.Tables(0).Rows(ind).Item("motion28")

            gate29 = dsPers.Tables(0).Rows(ind).Item("gate29")
            motion29 = dsPers.Tables(0).Rows(ind).Item("motion29")

            gate30 = dsPers.Tables(0).Rows(ind).Item("gate30")
            motion30 = dsPers.Tables(0).Rows(ind).Item("motion30")

            gate31 = dsPers.Tables(0).Rows(ind).Item("gate31")
            motion31 = dsPers.Tables(0).Rows(ind).Item("motion31")

            gate32 = dsPers.Tables(0).Rows(ind).Item("gate32")
            motion32 = dsPers.Tables(0).Rows(ind).Item("motion32")

            gate33 = dsPers.Tables(0).Rows(ind).Item("gate33")
            motion33 = dsPers.Tables(0).Rows(ind).Item("motion33")

            gate34 = dsPers.Tables(0).Rows(ind).Item("gate34")
            motion34 = dsPers.Tables(0).Rows(ind).Item("motion34")

            gate35 = dsPers.Tables(0).Rows(ind).Item("gate35")
            motion35 = dsPers.Tables(0).Rows(ind).Item("motion35")

            gate36 = dsPers.Tables(0).Rows(ind).Item("gate36")
            motion36 = dsPers.Tables(0).Rows(ind).Item("motion36")

            gate37 = dsPers.Tables(0).Rows(ind).Item("gate37")
            motion37 = dsPers.Tables(0).Rows(ind).Item("motion37")

            gate38 = dsPers.Tables(0).Rows(ind).Item("gate38")
            motion38 = dsPers.Tables(0).Rows(ind).Item("motion38")

            gate39 = dsPers.Tables(0).Rows(ind).Item("gate39")
            motion39 = dsPers.Tables(0).Rows(ind).Item("motion39")

            gate40 = dsPers.Tables(0).Rows(ind).Item("gate40")
            motion40 = dsPers.Tables(0).Rows(ind).Item("motion40")

            gate41 = dsPers.Tables(0).Rows(ind).Item("gate41")
            motion41 = dsPers.Tables(0).Rows(ind).Item("motion41")

            gate42 = dsPers.Tables(0).Rows(ind).Item("gate42")
            motion42 = dsPers.Tables(0).Rows(ind).Item("motion42")

            gate43 = dsPers.Tables(0).Rows(ind).Item("gate43")
            motion43 = dsPers.Tables(0).Rows(ind).Item("motion43")

            gate44 = dsPers.Tables(0).Rows(ind).Item("gate44")
            motion44 = dsPers.Tables(0).Rows(ind).Item("motion44")

            gate45 = dsPers.Tables(0).Rows(ind).Item("gate45")
            motion45 = dsPers.Tables(0).Rows(ind).Item("motion45")

            gate46 = dsPers.Tables(0).Rows(ind).Item("gate46")
            motion46 = dsPers.Tables(0).Rows(ind).Item("motion46")


            ' A person already in EACS_73 with this persid is skipped without any write, but index
            ' still advances below. Example: three source rows where the second is already present
            ' take four ticks and end with kayitedilenindex at 2.
            If PersonelVarmi(persid) = False Then
                ' Silver on black marks that persons are now being inserted, replacing the maroon
                ' wait colours set in Button3_Click.
                Label2.BackColor = Color.Silver
                Label2.ForeColor = Color.Black
                ProgressBar1.Value = ProgressBar1.Value + 1
                ' The counter is raised before the insert, so the label shows the number in
                ' progress. The Else branch below takes it back if the insert fails.
                kayitedilenindex += 1

                If ComboBox1.SelectedIndex = 0 Then
                    Label2.Text = "Transfer Personnels : " & kayitedilenindex
                ElseIf ComboBox1.SelectedIndex = 1 Then
                    Label2.Text = "Aktarılan Personel Sayısı : " & kayitedilenindex
                ElseIf ComboBox1.SelectedIndex = 2 Then
                    Label2.Text = "Aktarılan Personel Sayısı : " & kayitedilenindex
                End If

                ' Only a successful insert leads to the four follow-up rows, written in this
                ' order. Each one opens its own connection.
                If PersonelKaydet(persid, persih, persid1, persid2, persid3, persid4, hexadecimal, personName, surname, department, address, phone, mobil, access, credit, time, time1, time2, time3, time4, time5, time6, time7, time8, sifre1, sifre2, apb, state, picture, gate1, motion1, gate2, motion2, gate3, motion3, gate4, motion4, gate5, motion5, gate6, motion6, gate7, motion7, gate8, motion8, gate9, motion9, gate10, motion10, gate11, motion11, gate12, motion12, gate13, motion13, gate14, motion14, gate15, motion15, gate16, motion16, gate17, motion17, gate18, motion18, gate19, motion19, gate20, motion20, gate21, motion21, gate22, motion22, gate23, motion23, gate24, motion24, gate25, motion25, gate26, motion26, gate27, motion27, gate28, motion28, gate29, motion29, gate30, motion30, gate31, motion31, gate32, motion32, gate33, motion33, gate34, motion34, gate35, motion35, gate36, motion36, gate37, motion37, gate38, motion38, gate39, motion39, gate40, motion40, gate41, motion41, gate42, motion42, gate43, motion43, gate44, motion44, gate45, motion45, gate46, motion46) Then

                    MesajSave(persid)

                    ' elevatorKayıt has no Catch, so an error there leaves this handler after its
                    ' own Finally has run. In that case the time-window and counter rows for the
                    ' person are not written.
                    elevatorKayıt(persid)
                    PersonelZamanKayit(persid)

                    Me.PersonelKontorKayit(persid)
                Else
                    ' Undoes the early increment, so a failed person is not counted in the label
                    ' or the summary.
                    kayitedilenindex -= 1
                End If

            End If

            ' index advances on every non-final tick, whether the person was inserted, skipped or
            ' failed, so each source row is visited exactly once.
            index = index + 1

        End If
    End Sub

    ''' <summary>
    ''' Default counter row: Devrede is 1, CounterType is 0, and every load, price and total field
    ''' is 0. An error is shown.
    ''' </summary>
    Private Sub PersonelKontorKayit(ByVal Persid As Double)

        Dim con As SqlClient.SqlConnection
        Dim com As SqlClient.SqlCommand
        con = New SqlClient.SqlConnection("Server=" & AnaFormVeritabaniAdi & ";Database=EACS_73;Integrated Security=SSPI;user=sa")

        ' Every value except persid is a literal in the statement text.
        com = New SqlClient.SqlCommand("INSERT INTO TblCounter (persid,Devrede,CounterType,yuklekontor,Fiyat,TotalKontor,TotalFiyat) Values (@Persid,1,0,0,0,0,0)", con)
        com.Parameters.Add("@Persid", SqlDbType.BigInt).Value = Persid

        Try
            con.Open()
            com.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            con.Close()
            SqlClient.SqlConnection.ClearAllPools()
            con.Dispose()
            com.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Default time-window row: both windows run 00:00 to 00:00 and are inactive, and all seven
    ''' days are set to 1. An error is shown.
    ''' </summary>
    Private Sub PersonelZamanKayit(ByVal Persid As Double)
        Dim con As New SqlClient.SqlConnection("Server=" & AnaFormVeritabaniAdi & ";Database=EACS_73;Integrated Security=SSPI;user=sa")
        ' This statement fills the Zaman1 and Zaman2 start, finish and active columns of KapiSaat,
        ' which is a different column set from the one KapiSaatKaydet writes.
        Dim cmd As New SqlClient.SqlCommand("Insert Into KapiSaat (persid,Zaman1Start,Zaman1Finish,Zaman1Aktif,Zaman2Start,Zaman2Finish,Zaman2Aktif,Gun1,Gun2,Gun3,Gun4,Gun5,Gun6,Gun7) values (@Persid,'00:00','00:00',0,'00:00','00:00',0,1,1,1,1,1,1,1)", con)
        cmd.Parameters.Add("@persid", SqlDbType.BigInt).Value = Persid

        Try
            con.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            con.Close()
            SqlClient.SqlConnection.ClearAllPools()
            con.Dispose()
            cmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one Elevators row that sets 1 for floors 101 to 124 and 201 to 224 for the person.
    ''' Two loops build the column list and the value list in step, so the lists always have the
    ''' same length.
    ''' </summary>
    Public Sub elevatorKayıt(ByVal Persid As Double)

        Dim Fieldler As String = ""
        Dim deger As String = ""
        Dim ii As Integer = 0

        ' Trace: ii = 0 starts the lists with Persid,floor101 and @Persid,1. ii = 1 appends
        ' floor102 (100 + 2), and ii = 23 appends floor124, giving 24 floor columns from this
        ' loop.
        For ii = 0 To 23

            If ii = 0 Then
                Fieldler = "Persid,floor101"
                deger = "@Persid" & "," & 1
            Else

                Fieldler = Fieldler & ",floor" & 100 + (ii + 1)
                deger = deger & "," & 1
            End If

        Next

        Dim z As Integer

        ' The second loop adds floor201 to floor224 the same way (200 + z + 1). That gives 1 + 48
        ' columns and 49 values in all.
        For z = 0 To 23

            ' Even at z = 0 the name is appended with a leading comma, because the first loop has
            ' already started both lists.
            If z = 0 Then
                Fieldler = Fieldler & ",floor201"
                deger = deger & "," & 1
            Else

                Fieldler = Fieldler & ",floor" & 200 + (z + 1)
                deger = deger & "," & 1
            End If

        Next

        Dim con As New SqlClient.SqlConnection("Server=" & AnaFormVeritabaniAdi & ";Database=EACS_73;Integrated Security=SSPI;user=sa")

        ' Only the loop-generated column names and the literal 1 values are joined into the SQL
        ' text. persid is passed as a parameter.
        Dim cmd As New SqlClient.SqlCommand("Insert Into Elevators (" & Fieldler & ") values (" & deger & ")", con)
        cmd.Parameters.Add("@Persid", SqlDbType.BigInt).Value = Persid

        ' There is no Catch, so an exception leaves this method and reaches Timer1_Tick after
        ' Finally has closed the connection and cleared the pools.
        Try
            con.Open()
            cmd.ExecuteNonQuery()
        Finally

            con.Close()
            SqlClient.SqlConnection.ClearAllPools()

            con.Dispose()

            cmd.Dispose()


        End Try

    End Sub


    ''' <summary>
    ''' Fires only once, because it disables itself first. PersonnelAktar then runs from the message
    ''' loop after Button3_Click has returned.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        PersonnelAktar()
    End Sub

    ''' <summary>
    ''' Maps the combo index to Language (0 to 3 English, 1 to 1 Turkish, 2 to 2 Russian) and
    ''' relabels the form.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        If ComboBox1.SelectedIndex = 0 Then
            Language = 3
        ElseIf ComboBox1.SelectedIndex = 1 Then
            Language = 1
        ElseIf ComboBox1.SelectedIndex = 2 Then
            Language = 2
        End If

        If Language = 1 Then 'Türkçe
            Me.Text = "AC-072 den AC-073 e Veri Aktarım Programı"
            Label1.Text = "Eski Veri Tabanı Yolu"
            ToolTip1.SetToolTip(Button3, "Aktar")
            ToolTip1.SetToolTip(Button1, "Gözat")
            ToolTip1.SetToolTip(Button2, "Çıkış")
        ElseIf Language = 2 Then 'Rus


        ElseIf Language = 3 Then 'İngilizce
            Me.Text = "Transfer Data AC-072 To AC-073"
            Label1.Text = "Old Database"
            ToolTip1.SetToolTip(Button3, "Transfer")
            ToolTip1.SetToolTip(Button1, "Browse")
            ToolTip1.SetToolTip(Button2, "Exit")

        End If

    End Sub


End Class
