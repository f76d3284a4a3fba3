' Creates and upgrades the terminal-side SQLite data file, and fills two in-memory catalog lists
' kept in Vars. A single function does the work in three stages. First it makes the working
' folders. Next it creates the database file with its base tables, but only when the file does not
' yet exist. Then it opens a second connection and applies a long sequence of guarded schema
' changes, each run only when its column or table is absent from a schema snapshot. One command
' object and one connection variable are shared by both database stages, and the snapshot must be
' re-read after a table is created so later checks see its columns; the two catalog checks run
' last.
Imports System.IO
Imports System.Net

Imports System.Web.HttpUtility
Imports System.Web.HttpServerUtility
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Web


Imports ZXing

Imports Newtonsoft.Json

Imports System.Data.SqlClient
Imports System.Data.SQLite

Imports System.Threading

Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Module SubsFunc_Generic

    ''' <summary>
    ''' Returns True when Sp is True, or when the creation stage succeeds or is skipped and the
    ''' migration stage ends, whether or not every migration succeeded. Returns False only when
    ''' first-time creation fails or an exception escapes both inner handlers. Every guarded step
    ''' checks the schema first, so repeated calls only apply what is still missing.
    ''' </summary>
    Public Function CreateSQLiteDatabase(Optional ByVal Sp As Boolean = False) As Boolean

        '///-----------------------------------------------------------------------------------------------------------------------------
        '/// No se requiere en server
        '///-----------------------------------------------------------------------------------------------------------------------------
        If Sp = True Then
            ' With Sp set, nothing is touched: no folders, no lists and no database, and the
            ' caller still gets True.
            Return True
        End If

        '///-----------------------------------------------------------------------------------------------------------------------------
        '/// Solo para terminales Pdv
        '///-----------------------------------------------------------------------------------------------------------------------------
        Dim cnx As New SQLiteConnection
        ' The same command is reused for the creation script and for every migration. Its
        ' Connection is reassigned each time a new connection is opened, so it has to be rebound
        ' before each stage runs.
        Dim cmd As New SQLiteCommand
        ' str_sql always holds the last SQL text assigned, and each catch writes it to the error
        ' log, so the log shows which statement was in play. If the failure comes before any SQL
        ' is assigned, the log carries this initial text instead.
        Dim str_sql As String = "///new str_sql string\\\"

        ' Rows of this snapshot pair TABLE_NAME with COLUMN_NAME, so a table counts as present
        ' when any of its column rows exists. The snapshot is not live: tables created and columns
        ' added later do not show up in it until GetSchema is called again.
        Dim dtSchema As DataTable

        '/// crear directorios
        Directory.CreateDirectory(Vars.mPathDocsPdv & "Data")
        ' Cfg and FRC are made the same way as Data; Directory.CreateDirectory does nothing when a
        ' folder already exists, so these calls are harmless on every start. The paths are built
        ' by plain concatenation, so Vars.mPathDocsPdv must already end with a directory
        ' separator. These calls sit outside the Try, so an I/O failure here reaches the caller as
        ' an exception, not as a False result.
        Directory.CreateDirectory(Vars.mPathDocsPdv & "Cfg")
        Directory.CreateDirectory(Vars.mPathDocsPdv & "FRC")


        ' Outer handler. Anything that escapes the inner blocks, such as a failure in host-name
        ' lookup or in CreateFile, is logged here and turned into a False result.
        Try


            ' Each entry is one semicolon-separated record with seven fields: a sequential id, the
            ' code, the description and four 0/1 flags. They line up with the seven columns of
            ' c_UsoCFDI defined below: id, c_UsoCFDI, descripcion, fisica, moral, v33 and v40. For
            ' example "12;D01;...;1;0;1;1" gives fisica 1, moral 0, v33 1 and v40 1. The list is
            ' replaced on every call that passes the Sp check, even when the database work later
            ' fails.
            Vars.lstUsoCFDI = New List(Of String) From {
                                                            "1;G01;Adquisición de mercancias.;1;1;1;1",
                                                            "2;G02;Devoluciones, descuentos o bonificaciones.;1;1;1;1",
                                                            "3;G03;Gastos en general.;1;1;1;1",
                                                            "4;I01;Construcciones.;1;1;1;1",
                                                            "5;I02;Mobilario y equipo de oficina por inversiones.;1;1;1;1",
                                                            "6;I03;Equipo de transporte.;1;1;1;1",
                                                            "7;I04;Equipo de computo y accesorios.;1;1;1;1",
                                                            "8;I05;Dados, troqueles, moldes, matrices y herramental.;1;1;1;1",
                                                            "9;I06;Comunicaciones telefónicas.;1;1;1;1",
                                                            "10;I07;Comunicaciones satelitales.;1;1;1;1",
                                                            "11;I08;Otra maquinaria y equipo.;1;1;1;1",
                                                            "12;D01;Honorarios médicos, dentales y gastos hospitalarios.;1;0;1;1",
                                                            "13;D02;Gastos médicos por incapacidad o discapacidad.;1;0;1;1",
                                                            "14;D03;Gastos funerales.;1;0;1;1",
                                                            "15;D04;Donativos.;1;0;1;1",
                                                            "16;D05;Intereses reales efectivamente pagados por créditos hipotecarios (casa habitación).;1;0;1;1",
                                                            "17;D06;Aportaciones voluntarias al SAR.;1;0;1;1",
                                                            "18;D07;Primas por seguros de gastos médicos.;1;0;1;1",
                                                            "19;D08;Gastos de transportación escolar obligatoria.;1;0;1;1",
                                                            "20;D09;Depósitos en cuentas para el ahorro, primas que tengan como base planes de pensiones.;1;0;1;1",
                                                            "21;D10;Pagos por servicios educativos (colegiaturas).;1;0;1;1",
                                                            "22;P01;Por definir.;1;1;1;0",
                                                            "23;S01;Sin efectos fiscales.;1;1;0;1",
                                                            "24;CP01;Pagos.;1;1;0;1",
                                                            "25;CN01;Nómina.;1;0;0;1"
                                                        }


            ' Same seven-field layout as the usage list, lined up with the c_RegimenFiscal
            ' columns. Codes are not unique: 607 appears twice, once with flags 0;1;1;0 and once
            ' with 1;0;0;1. Only the leading id, 5 or 6, tells those two rows apart, which fits
            ' the table below being keyed on id rather than on the code.
            Vars.lstRegimenFiscal = New List(Of String) From {
                                                            "1;601;General de Ley Personas Morales;0;1;1;1",
                                                            "2;603;Personas Morales con Fines no Lucrativos;0;1;1;1",
                                                            "3;605;Sueldos y Salarios e Ingresos Asimilados a Salarios;1;0;1;1",
                                                            "4;606;Arrendamiento;1;0;1;1",
                                                            "5;607;Régimen de Enajenación o Adquisición de Bienes;0;1;1;0",
                                                            "6;607;Régimen de Enajenación o Adquisición de Bienes;1;0;0;1",
                                                            "7;608;Demás ingresos;1;0;1;1",
                                                            "8;610;Residentes en el Extranjero sin Establecimiento Permanente en México;1;1;1;1",
                                                            "9;611;Ingresos por Dividendos (socios y accionistas);1;0;1;1",
                                                            "10;612;Personas Físicas con Actividades Empresariales y Profesionales;1;0;1;1",
                                                            "11;614;Ingresos por intereses;1;0;1;1",
                                                            "12;615;Régimen de los ingresos por obtención de premios;1;0;1;1",
                                                            "13;616;Sin obligaciones fiscales;1;0;1;1",
                                                            "14;620;Sociedades Cooperativas de Producción que optan por diferir sus ingresos;0;1;1;1",
                                                            "15;621;Incorporación Fiscal;1;0;1;1",
                                                            "16;622;Actividades Agrícolas, Ganaderas, Silvícolas y Pesqueras;0;1;1;1",
                                                            "17;623;Opcional para Grupos de Sociedades;0;1;1;1",
                                                            "18;624;Coordinados;0;1;1;1",
                                                            "19;625;Régimen de las Actividades Empresariales con ingresos a través de Plataformas Tecnológicas;1;0;1;1",
                                                            "20;626;Régimen Simplificado de Confianza;1;1;1;1",
                                                            "21;628;Hidrocarburos;0;1;1;1",
                                                            "22;629;De los Regímenes Fiscales Preferentes y de las Empresas Multinacionales;1;0;1;1",
                                                            "23;630;Enajenación de acciones en bolsa de valores;1;0;1;1"
                                                        }

            ' Default server string, written into the new parameter row and into every server
            ' column added later. For a host named POS1 it becomes "POS1\SQLExpress,1433", which
            ' is the host name, the SQLExpress instance and port 1433.
            Dim dbServerName As String = Net.Dns.GetHostName.ToString & "\SQLExpress,1433"


            '/// MAIN DB  

            If Not System.IO.File.Exists(Vars.mStrSQLiteDataDBFile) Then
                ' The file is created only when missing, so the base tables and the single default
                ' parameter row are written once. An existing file, however old, skips straight to
                ' the migration stage below.
                SQLiteConnection.CreateFile(Vars.mStrSQLiteDataDBFile)

                '/// Crear Main DB
                Try
                    ' Opening this connection is the first step that can fail once the empty file
                    ' exists. Any failure from here until the script has run deletes the file, so
                    ' the next call starts creation again.
                    cnx = New SQLiteConnection With {
                        .ConnectionString = Vars.mStrSQLiteDataDBConnString
                    }
                    cnx.Open()
                    ' Binds the shared command to this connection before the creation script runs.
                    cmd.Connection = cnx

                    ' Base schema in one script: the parameter table with its first row, the order
                    ' request log with a unique index on its key, and the order request text
                    ' table. The inserted row uses suc 0, fixed values for license, abr, caj, pos,
                    ' nomCta and tipoVta, and the host-based server string; folPaypal takes its
                    ' default 0. Every other column and table the function knows about is added by
                    ' the migration stage, which runs right after on the same call.
                    str_sql = "
                    CREATE TABLE IF NOT EXISTS [WebAPI_Pdv_Prm] (
                    [suc] INTEGER PRIMARY KEY ASC AUTOINCREMENT NOT NULL,
                    [sqlServer] VARCHAR(512) NOT NULL,
                    [license] VARCHAR(6) NOT NULL,
                    [abr] VARCHAR(4) NOT NULL,
                    [caj] VARCHAR(4) NOT NULL,
                    [pos] VARCHAR(3) NOT NULL,
                    [nomCta] VARCHAR(2024) DEFAULT (null),
                    [folPaypal] INTEGER DEFAULT 0,
                    [tipoVta] VARCHAR(2) NOT NULL
                    );

                    INSERT INTO WebAPI_Pdv_Prm(suc, sqlServer, license, abr, caj, pos, nomCta, tipoVta) VALUES (0, '" & dbServerName & "', '000999', '1072', '1071', '05', 'Web', '3');

                    CREATE TABLE IF NOT EXISTS [ordersRequest] (
                    [request_id] INTEGER PRIMARY KEY ASC AUTOINCREMENT NOT NULL,
                    [date] INTEGER DEFAULT (DATETIME('now')),
                    [webOrder] VARCHAR(256) NOT NULL,
                    [webDate] INTEGER,
                    [pdvCta] VARCHAR(256),
                    [pdvFec] INTEGER,
                    [status] VARCHAR(10) NOT NULL,
                    [msg] TEXT,
                    [ipaddr] VARCHAR(20),
                    [folioPaypal] TEXT,
                    [userid] INTEGER,
                    [username] VARCHAR(256)
                    );

                    CREATE UNIQUE INDEX [request_id] ON [ordersRequest] ([request_id] ASC);

                    CREATE TABLE IF NOT EXISTS [ordersRequest_cardex] (
                    [request_id] INTEGER NOT NULL,
                    [request_text] TEXT
                    );"

                    ' System.Data.SQLite runs each semicolon-separated statement of the
                    ' CommandText in turn, so one ExecuteNonQuery carries the whole script. No
                    ' transaction is opened, so statements that succeeded before a failure stay
                    ' written, and the catch removes the whole file instead.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    ' Closed here on success. The Finally below closes it again on every path,
                    ' including the early return from the catch.
                    cnx.Close()
                Catch ex As Exception
                    ' The log line holds the full creation script from str_sql, followed by the
                    ' exception message.
                    WriteErrorLog("CreateSQLiteDatabase CreateDB, str_sql: " & str_sql & " - " & ex.Message, False, Nothing)
                    Try
                        ' Removing the half-built file makes File.Exists false on the next call,
                        ' so creation is tried again from scratch rather than migrating a file
                        ' that lacks the base tables. A failed delete is swallowed, and the
                        ' function still returns False.
                        System.IO.File.Delete(Vars.mStrSQLiteDataDBFile)
                    Catch ex1 As Exception
                    End Try
                    ' A Return inside the Catch still runs the Finally, so the connection is
                    ' closed before the caller sees False.
                    Return False
                Finally
                    cnx.Close()
                End Try

            End If

            ' Migration stage, run on every call for both new and old files. Each block follows
            ' one rule: look up the column or table in dtSchema and run its DDL only when it is
            ' absent, so a re-run skips everything already applied. An exception in any block
            ' stops the remaining blocks and is logged, but does not change the result.
            Try

                ' A fresh connection is opened even when the creation stage just ran, because that
                ' connection was closed; the shared command is rebound right after.
                cnx = New SQLiteConnection With {
                        .ConnectionString = Vars.mStrSQLiteDataDBConnString
                    }
                cnx.Open()
                cmd.Connection = cnx

                ' Taken once here, then re-read only after blocks that create or rebuild a table.
                ' Added columns do not appear in this snapshot, which is harmless while no two
                ' blocks test the same column. A new block that adds a column which is tested
                ' again later must refresh the snapshot first, or the later ALTER fails with a
                ' duplicate column error.
                dtSchema = cnx.GetSchema("Columns")

                ' On a newly created file this check and the tipoVta check find their columns from
                ' the creation script and skip. On files made before those columns existed, they
                ' add them.
                If dtSchema.Select("COLUMN_NAME = 'folPaypal' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [folPaypal] INTEGER DEFAULT 0;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                ' SQLite only allows ADD COLUMN with NOT NULL when a non-null default is given.
                ' The default '3' also becomes the value in every existing row, matching the
                ' tipoVta that the creation script inserts.
                If dtSchema.Select("COLUMN_NAME = 'tipoVta' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [tipoVta] VARCHAR(2) NOT NULL DEFAULT '3';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If


                ' Gift card and reward settings follow. Each new column gets its declared default
                ' in every existing row, so the single parameter row reads '000', '1', '0000' and
                ' so on without any UPDATE.
                If dtSchema.Select("COLUMN_NAME = 'GiftCardGroup' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardGroup] VARCHAR(3) DEFAULT '000';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                If dtSchema.Select("COLUMN_NAME = 'GiftCardStore' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardStore] VARCHAR(3) DEFAULT '000';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                If dtSchema.Select("COLUMN_NAME = 'GiftCardName' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardName] VARCHAR(3) DEFAULT 'Certificado';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                If dtSchema.Select("COLUMN_NAME = 'RewardGroup' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [RewardGroup] VARCHAR(3) DEFAULT '000';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                If dtSchema.Select("COLUMN_NAME = 'RewardCategory' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [RewardCategory] VARCHAR(1) DEFAULT '1';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                If dtSchema.Select("COLUMN_NAME = 'RewardStore' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [RewardStore] VARCHAR(3) DEFAULT '000';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                If dtSchema.Select("COLUMN_NAME = 'RewardCashier' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [RewardCashier] VARCHAR(4) DEFAULT '0000';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                ' Defaults here are zero-filled strings sized to the declared length, for example
                ' eight zeros for RewardFolio, so readers get text with its leading zeros kept.
                If dtSchema.Select("COLUMN_NAME = 'RewardFolio' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [RewardFolio] VARCHAR(8) DEFAULT '00000000';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                If dtSchema.Select("COLUMN_NAME = 'RewardNote' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [RewardNote] VARCHAR(6) DEFAULT '000000';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                ' ordersRequest gained userid and username after its first layout. Files created
                ' by the current script already have both, so these two blocks run only on older
                ' files.
                If dtSchema.Select("COLUMN_NAME = 'userid' AND TABLE_NAME = 'ordersRequest'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE ordersRequest ADD COLUMN [userid] INTEGER;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                If dtSchema.Select("COLUMN_NAME = 'username' AND TABLE_NAME = 'ordersRequest'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE ordersRequest ADD COLUMN [username] VARCHAR(256);"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If



                ' cardex is created here with its full current column set, including method and
                ' body. The snapshot is then refreshed, so both cardex column checks below find
                ' those columns and skip.
                If dtSchema.Select("TABLE_NAME = 'cardex'").Length = 0 Then
                    '/// add table
                    str_sql = "CREATE TABLE IF NOT EXISTS [cardex] (
                    [id] INTEGER PRIMARY KEY ASC AUTOINCREMENT NOT NULL,
                    [date] DATETIME NOT NULL DEFAULT (DATETIME('now')),
                    [requestUri] TEXT,
                    [method] VARCHAR(20),
                    [status] INTEGER,
                    [statusMsg] TEXT,
                    [ipaddr] VARCHAR(20),
                    [userid] INTEGER,
                    [username] VARCHAR(50),
                    [body] VARCHAR
                    );"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    ' Without this refresh, the method check below would still find no cardex rows
                    ' and would try to add method to the new table, failing with a duplicate
                    ' column error and ending the migration stage.
                    dtSchema = cnx.GetSchema("Columns")
                End If
                ' Runs only for a cardex that predates the method column. After method is added,
                ' the table is copied into cardexbk, which has the same columns minus body; the
                ' old table is then dropped and the copy renamed to cardex. Trace for an old file:
                ' cardex gains method, its rows are copied with their ids and dates, and the table
                ' is swapped. body is then missing, and the body check further down adds it back
                ' as an empty column.
                If dtSchema.Select("COLUMN_NAME = 'method' AND TABLE_NAME = 'cardex'").Length = 0 Then

                    '/// add column
                    str_sql = "ALTER TABLE cardex ADD COLUMN [method] VARCHAR(20);"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    '/// columnas longitud
                    str_sql = "CREATE TABLE IF NOT EXISTS [cardexbk] (
                    [id] INTEGER PRIMARY KEY ASC AUTOINCREMENT NOT NULL,
                    [date] DATETIME NOT NULL DEFAULT (DATETIME('now')),
                    [requestUri] TEXT,
                    [method] VARCHAR(20),
                    [status] INTEGER,
                    [statusMsg] TEXT,
                    [ipaddr] VARCHAR(20),
                    [userid] INTEGER,
                    [username] VARCHAR(50)
                    );"
                    ' Same definition as the current cardex minus body; the INSERT below fills it.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    ' The target has no column list, so this relies on the nine selected columns
                    ' lining up in order with the nine columns of cardexbk. Copying id keeps the
                    ' original autoincrement keys.
                    str_sql = "INSERT INTO cardexbk
                            SELECT id,date,requestUri,method,status,statusMsg,ipaddr,userid,username
                            FROM cardex;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    ' Both statements run in one call. Once cardex is dropped, the rename gives
                    ' the copy the old name, so the table keeps its name for everything that uses
                    ' it.
                    str_sql = "DROP table cardex;
                               ALTER TABLE cardexbk RENAME TO cardex;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    ' Refresh after the swap, so later checks see the rebuilt cardex, which has no
                    ' body column yet.
                    dtSchema = cnx.GetSchema("Columns")

                End If


                ' Same NOT NULL rule as tipoVta: SQLite needs the '001' default for the ALTER to
                ' succeed, and existing rows take that value.
                If dtSchema.Select("COLUMN_NAME = 'sucursal' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [sucursal] VARCHAR(5) NOT NULL DEFAULT '001';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If


                '/// sucursales tickets
                If dtSchema.Select("TABLE_NAME = 'sucursalesTickets'").Length = 0 Then
                    '/// add table
                    str_sql = "CREATE TABLE IF NOT EXISTS [sucursalesTickets] (
                    [id] INTEGER PRIMARY KEY ASC AUTOINCREMENT NOT NULL,
                    [sucursal] VARCHAR(5) NOT NULL,
                    [descripcion] TEXT,
                    [url] TEXT,
                    [date] DATETIME NOT NULL DEFAULT (DATETIME('now'))
                    );"
                    ' sucursalesTickets and sucursales share one definition. Each is created only
                    ' when no column rows exist for it.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    ' Refresh so the new table's columns are visible to later checks.
                    dtSchema = cnx.GetSchema("Columns")
                End If
                '/// sucursales
                If dtSchema.Select("TABLE_NAME = 'sucursales'").Length = 0 Then
                    '/// add table
                    str_sql = "CREATE TABLE IF NOT EXISTS [sucursales] (
                    [id] INTEGER PRIMARY KEY ASC AUTOINCREMENT NOT NULL,
                    [sucursal] VARCHAR(5) NOT NULL,
                    [descripcion] TEXT,
                    [url] TEXT,
                    [date] DATETIME NOT NULL DEFAULT (DATETIME('now'))
                    );"
                    ' sucursales is created without sistema. Because the snapshot is refreshed,
                    ' the later sistema check sees the table but not that column, and adds the
                    ' column on the same run.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    dtSchema = cnx.GetSchema("Columns")
                End If


                '/// ===============================================================================================================================================================
                '/// VIP
                If dtSchema.Select("COLUMN_NAME = 'vipServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [vipServer] VARCHAR(512);
                               UPDATE WebAPI_Pdv_Prm SET vipServer = '" & dbServerName & "';"
                    ' Each server column is added and then filled with the host-based server
                    ' string by an UPDATE with no WHERE, so every row of the parameter table gets
                    ' it. Without the UPDATE the column would stay NULL, since it declares no
                    ' default.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                If dtSchema.Select("COLUMN_NAME = 'vipLic' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [vipLic] VARCHAR(6);
                               UPDATE WebAPI_Pdv_Prm SET vipLic = '000999';"
                    ' Licence columns are filled with the fixed string '000999' the same way, the
                    ' same value the creation script puts into license.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// CER
                If dtSchema.Select("COLUMN_NAME = 'cerServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [cerServer] VARCHAR(512);
                               UPDATE WebAPI_Pdv_Prm SET cerServer = '" & dbServerName & "';"
                    ' cerServer follows the same add-and-fill pattern as vipServer.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                If dtSchema.Select("COLUMN_NAME = 'cerLic' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [cerLic] VARCHAR(6);
                               UPDATE WebAPI_Pdv_Prm SET cerLic = '000999';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If


                '/// RFC
                If dtSchema.Select("COLUMN_NAME = 'rfcServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [rfcServer] VARCHAR(512);
                               UPDATE WebAPI_Pdv_Prm SET rfcServer = '" & dbServerName & "';"
                    ' The rfc server and licence are separate blocks, like every pair, so a file
                    ' that already has one of the two still gets the other.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                If dtSchema.Select("COLUMN_NAME = 'rfcLic' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [rfcLic] VARCHAR(6);
                               UPDATE WebAPI_Pdv_Prm SET rfcLic = '000999';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// instanciasPdv
                If dtSchema.Select("COLUMN_NAME = 'instanciasPdv' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [instanciasPdv] INTEGER DEFAULT 0;"
                    ' Integer setting with default 0; existing rows read 0 at once.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// body
                If dtSchema.Select("COLUMN_NAME = 'body' AND TABLE_NAME = 'cardex'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE cardex ADD COLUMN [body] VARCHAR;"
                    ' Adds body back to cardex for files whose cardex was rebuilt above or was
                    ' created before body existed. A cardex created earlier in this run already
                    ' has body, so this check skips.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// ===============================================================================================================================================================

                '/// GiftCardPOST
                If dtSchema.Select("COLUMN_NAME = 'GiftCardPOST' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardPOST] INTEGER DEFAULT 0;"
                    ' GiftCardPOST defaults to 0. The gift card columns that follow declare no
                    ' default and read NULL until set, except GiftCardFolioPaypal, which starts at
                    ' 1.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// GiftCardCashier
                If dtSchema.Select("COLUMN_NAME = 'GiftCardCashier' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardCashier] VARCHAR(4);"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// GiftCardPayPlu
                If dtSchema.Select("COLUMN_NAME = 'GiftCardPayPlu' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardPayPlu] VARCHAR(5);"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// GiftCardPos
                If dtSchema.Select("COLUMN_NAME = 'GiftCardPos' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardPos] VARCHAR(2);"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// GiftCardPrefix
                If dtSchema.Select("COLUMN_NAME = 'GiftCardPrefix' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardPrefix] VARCHAR(8);"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// GiftCardFolioPaypal
                If dtSchema.Select("COLUMN_NAME = 'GiftCardFolioPaypal' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardFolioPaypal] INTEGER DEFAULT 1;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                If dtSchema.Select("COLUMN_NAME = 'GiftCardCertPlu' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GiftCardCertPlu] VARCHAR (5);"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// CFDI USOS
                If dtSchema.Select("COLUMN_NAME = 'v40' AND TABLE_NAME = 'c_UsoCFDI'").Length = 0 Then

                    ' The catalog table is replaced whenever it lacks v40, which covers both a
                    ' missing table and an older layout. DROP removes any rows it had, so the
                    ' table comes out empty. Foreign key enforcement is switched off around the
                    ' drop and back on afterwards. The TRUE defaults are SQLite keywords stored as
                    ' 1.
                    str_sql = "
PRAGMA foreign_keys = false;
DROP TABLE IF EXISTS ""c_UsoCFDI"";
CREATE TABLE ""c_UsoCFDI"" (
  ""id"" INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT,
  ""c_UsoCFDI"" VARCHAR(5) NOT NULL,
  ""descripcion"" VARCHAR(512),
  ""fisica"" integer DEFAULT TRUE,
  ""moral"" integer DEFAULT TRUE,
  ""v33"" integer,
  ""v40"" integer
);

PRAGMA foreign_keys = true;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    ' Refresh so later checks see the rebuilt catalog table.
                    dtSchema = cnx.GetSchema("Columns")
                End If

                '/// Regimen Fiscal 
                If dtSchema.Select("COLUMN_NAME = 'v40' AND TABLE_NAME = 'c_RegimenFiscal'").Length = 0 Then

                    ' Same replacement rule as c_UsoCFDI, but id is a plain INTEGER primary key
                    ' rather than AUTOINCREMENT; it still takes the next rowid when none is given.
                    ' The key is id because codes can repeat, as 607 does in the list above.
                    str_sql = "
PRAGMA foreign_keys = false;
DROP TABLE IF EXISTS ""c_RegimenFiscal"";
CREATE TABLE ""c_RegimenFiscal"" (
  ""id"" INTEGER NOT NULL,
  ""c_RegimenFiscal"" VARCHAR(5) NOT NULL,
  ""descripcion"" VARCHAR(512),
  ""fisica"" integer DEFAULT TRUE,
  ""moral"" integer DEFAULT TRUE,
  ""v33"" integer,
  ""v40"" integer,
  PRIMARY KEY (""id"")
);

PRAGMA foreign_keys = true;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    ' Refresh after rebuilding the regime catalog, so its v40 column counts on
                    ' later checks.
                    dtSchema = cnx.GetSchema("Columns")
                End If

                '/// ReportsUseName
                If dtSchema.Select("COLUMN_NAME = 'ReportsUseName' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [ReportsUseName] INTEGER DEFAULT 0;"
                    ' ReportsUseName defaults to 0. ReportsName, added next, has no default and
                    ' reads NULL.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// ReportsName
                If dtSchema.Select("COLUMN_NAME = 'ReportsName' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [ReportsName] VARCHAR (512);"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// SVC
                If dtSchema.Select("COLUMN_NAME = 'svcServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [svcServer] VARCHAR(512);
                               UPDATE WebAPI_Pdv_Prm SET svcServer = '" & dbServerName & "';"
                    ' svcServer is filled with the host-based server string like the other server
                    ' columns, but has no licence column alongside it.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// NombreFiscal
                If dtSchema.Select("COLUMN_NAME = 'NombreFiscal' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [NombreFiscal] VARCHAR(256);"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// ImpresorReportes
                If dtSchema.Select("COLUMN_NAME = 'ImpresorReportes' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [ImpresorReportes] VARCHAR(256);"
                    ' Text settings such as NombreFiscal and ImpresorReportes declare no default,
                    ' so existing rows read NULL until they are set.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// cardexReports
                If dtSchema.Select("TABLE_NAME = 'cardexReports'").Length = 0 Then
                    '/// add table
                    str_sql = "CREATE TABLE IF NOT EXISTS [cardexReports] (
                    [id] INTEGER PRIMARY KEY ASC AUTOINCREMENT NOT NULL,
                    [date] DATETIME NOT NULL DEFAULT (DATETIME('now')),
                    [report] VARCHAR(10),
                    [branch] VARCHAR(10),
                    [userID] VARCHAR(512),
                    [deviceID] VARCHAR(512),
                    [requestUri] TEXT,
                    [method] VARCHAR(20),
                    [status] INTEGER,
                    [statusMsg] TEXT,
                    [ipaddr] VARCHAR(20),
                    [usernameid] INTEGER,
                    [username] VARCHAR(50)
                    );"
                    ' Log table for report requests, holding the report, branch, user, device and
                    ' request details. It is created once, and the snapshot is refreshed after it.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    dtSchema = cnx.GetSchema("Columns")
                End If

                '/// Reports PDF
                If dtSchema.Select("COLUMN_NAME = 'PDFReports' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [PDFReports] INTEGER DEFAULT 1;"
                    ' PDFReports defaults to 1, so the existing parameter row reads 1.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// sistema en tabla sucursales
                If dtSchema.Select("COLUMN_NAME = 'sistema' AND TABLE_NAME = 'sucursales'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE sucursales ADD COLUMN [sistema] INTEGER DEFAULT 1;"
                    ' sucursales gains sistema with default 1 for each existing row, whether the
                    ' table came from an earlier run or was created above in this run.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// Choice reports source
                If dtSchema.Select("COLUMN_NAME = 'ReportsSucBDPdv' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [ReportsSucBDPdv] INTEGER DEFAULT 1;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// SQL Timeout
                If dtSchema.Select("COLUMN_NAME = 'SQLTimeOut' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [SQLTimeOut] INTEGER DEFAULT 30;"
                    ' SQLTimeOut defaults to 30 in every existing row.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// ANV
                If dtSchema.Select("COLUMN_NAME = 'anvServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [anvServer] VARCHAR(512);
                               UPDATE WebAPI_Pdv_Prm SET anvServer = '" & dbServerName & "';"
                    ' The anv server and licence pair follows the same add-and-fill pattern as the
                    ' other pairs.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                If dtSchema.Select("COLUMN_NAME = 'anvLic' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [anvLic] VARCHAR(6);
                               UPDATE WebAPI_Pdv_Prm SET anvLic = '000999';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// ReportsVector
                If dtSchema.Select("COLUMN_NAME = 'ReportsVector' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    ' StrDup(256, "1") builds a string of 256 "1" characters, one per position of
                    ' the declared VARCHAR(256). That string becomes the default for every
                    ' existing row.
                    Dim rep As String = StrDup(256, "1")
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [ReportsVector] VARCHAR(256) DEFAULT '" & rep & "';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '///numClienteSierra
                If dtSchema.Select("COLUMN_NAME = 'numClienteSierra' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then

                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [numClienteSierra] VARCHAR(6);"
                    ' numClienteSierra is six-character text with no default, so it reads NULL
                    ' until set.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// ReportsGenerated
                If dtSchema.Select("COLUMN_NAME = 'GeneratedReportsVector' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    ' Same 256-character default of "1" characters as ReportsVector.
                    Dim rep As String = StrDup(256, "1")
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [GeneratedReportsVector] VARCHAR(256) DEFAULT '" & rep & "';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// bolAllReports
                If dtSchema.Select("COLUMN_NAME = 'bolAllReports' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    ' bolAllReports starts at 0 in existing rows.
                    Dim rep As String = StrDup(256, "1")
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolAllReports] INTEGER DEFAULT 0;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// bolUploadReports
                If dtSchema.Select("COLUMN_NAME = 'bolUploadReports' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    Dim rep As String = StrDup(256, "1")
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolUploadReports] INTEGER DEFAULT 1;"
                    ' bolUploadReports starts at 1, unlike the other report flags around it.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// bolCloudReportServer
                If dtSchema.Select("COLUMN_NAME = 'bolCloudReportServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    Dim rep As String = StrDup(256, "1")
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolCloudReportServer] INTEGER DEFAULT 0;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// bolUploadReportsPdf
                If dtSchema.Select("COLUMN_NAME = 'bolUploadReportsPdf' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    Dim rep As String = StrDup(256, "1")
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolUploadReportsPdf] INTEGER DEFAULT 0;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// bolArgus
                If dtSchema.Select("COLUMN_NAME = 'bolArgus' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    Dim rep As String = StrDup(256, "1")
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolArgus] INTEGER DEFAULT 0;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// argusVecSub
                If dtSchema.Select("COLUMN_NAME = 'argusVecSub' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [argusVecSub] VARCHAR(10) DEFAULT '11100044';"
                    ' The default is the literal text '11100044', stored as given in a VARCHAR(10)
                    ' column.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// argusVtaTip
                If dtSchema.Select("COLUMN_NAME = 'argusVtaTip' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [argusVtaTip] VARCHAR(256) DEFAULT 'Comedor,11101|Para Llevar,11102|A Domicilio,11103|En Auto,11104|Otros,';"
                    ' The default is a list of entries separated by '|', each a label and a value
                    ' separated by a comma, for example "Comedor,11101". The last entry, "Otros,",
                    ' has an empty value, so splitting it on the comma yields an empty second
                    ' field.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// argusRep05Otros
                If dtSchema.Select("COLUMN_NAME = 'argusRep05Otros' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [argusRep05Otros] INTEGER DEFAULT 0;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// pdfGen
                If dtSchema.Select("COLUMN_NAME = 'pdfGen' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [pdfGen] INTEGER DEFAULT 1;"
                    ' pdfGen starts at 1 in existing rows.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// DEL
                If dtSchema.Select("COLUMN_NAME = 'delServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [delServer] VARCHAR(512);
                               UPDATE WebAPI_Pdv_Prm SET delServer = '" & dbServerName & "';"
                    ' delServer follows the add-and-fill pattern but has no licence column.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If


                '/// RAPPI
                '/// rappiTerminals
                If dtSchema.Select("TABLE_NAME = 'rappiTerminals'").Length = 0 Then
                    '/// add table
                    str_sql = "
                    PRAGMA foreign_keys = false;

                    CREATE TABLE IF NOT EXISTS [rappiTerminals] (
                    [terminal] VARCHAR(3) NOT NULL,
                    [ipaddr] VARCHAR(20),
                    [storeid] VARCHAR(20),
                    [status] INTEGER DEFAULT 0,
                    [lastUpdate] DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
                    PRIMARY KEY ([terminal])
                    );
                    CREATE TRIGGER [UpdatelastUpdate]
                    AFTER UPDATE
                    ON [rappiTerminals]
                    FOR EACH ROW
                    WHEN NEW.lastUpdate <= OLD.lastUpdate
                    BEGIN
                        update rappiTerminals set lastUpdate=CURRENT_TIMESTAMP where terminal=OLD.terminal;
                    END;

                    PRAGMA foreign_keys = true;"
                    ' rappiTerminals holds one row per terminal code, keyed by terminal. After any
                    ' UPDATE that leaves lastUpdate unchanged or earlier, the trigger sets
                    ' lastUpdate to CURRENT_TIMESTAMP. For example, updating only status leaves
                    ' NEW.lastUpdate equal to OLD, so the trigger fires; an UPDATE that writes a
                    ' later lastUpdate keeps that value. The trigger's own UPDATE does not fire it
                    ' again, because SQLite leaves recursive triggers off by default.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    ' Refresh so the new table's columns appear in the snapshot.
                    dtSchema = cnx.GetSchema("Columns")
                End If
                '/// rappiStoreId
                If dtSchema.Select("COLUMN_NAME = 'rappiStoreId' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [rappiStoreId] VARCHAR(20);"
                    ' The rappi settings mirror the web order columns of the parameter row (abr,
                    ' caj, pos, nomCta, tipoVta) under a rappi prefix.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// rappiPagoPlu
                If dtSchema.Select("COLUMN_NAME = 'rappiPagoPlu' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [rappiPagoPlu] VARCHAR(5);"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// rappiPagarCta
                If dtSchema.Select("COLUMN_NAME = 'rappiPagarCta' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [rappiPagarCta] INTEGER DEFAULT 0;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// rappiAbr
                If dtSchema.Select("COLUMN_NAME = 'rappiAbr' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [rappiAbr] VARCHAR(4);"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// rappiCaj
                If dtSchema.Select("COLUMN_NAME = 'rappiCaj' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [rappiCaj] VARCHAR(4);"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// rappiPos
                If dtSchema.Select("COLUMN_NAME = 'rappiPos' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [rappiPos] VARCHAR(3);"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// rappiNomCta
                If dtSchema.Select("COLUMN_NAME = 'rappiNomCta' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [rappinomCta] VARCHAR(2024) DEFAULT (null);"
                    ' The check looks for rappiNomCta, while the column is added as rappinomCta.
                    ' SQLite treats column names case-insensitively, and DataTable.Select compares
                    ' strings case-insensitively unless CaseSensitive is set, so the check matches
                    ' on later runs.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// rappiTipoVta
                If dtSchema.Select("COLUMN_NAME = 'rappiTipoVta' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [rappiTipoVta] VARCHAR(2) DEFAULT '8';"
                    ' rappiTipoVta defaults to '8', whereas tipoVta defaults to '3'.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// rappiTermPuertoTcp
                If dtSchema.Select("COLUMN_NAME = 'rappiTermPuertoTcp' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [rappiTermPuertoTcp] INTEGER DEFAULT 9500;"
                    ' rappiTermPuertoTcp defaults to 9500 in every existing row.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// useOtpPass
                If dtSchema.Select("COLUMN_NAME = 'useOtpPass' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [useOtpPass] INTEGER DEFAULT 0;"
                    ' useOtpPass starts at 0.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// bolReport9999
                If dtSchema.Select("COLUMN_NAME = 'bolReport9999' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolReport9999] INTEGER DEFAULT 1;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// cfdiVer
                If dtSchema.Select("COLUMN_NAME = 'cfdiVer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [cfdiVer] INTEGER DEFAULT 40;"
                    ' cfdiVer defaults to the integer 40.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// impresorRFC
                If dtSchema.Select("COLUMN_NAME = 'impresorRFC' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [impresorRFC] VARCHAR(512);"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// opeServer
                If dtSchema.Select("COLUMN_NAME = 'opeServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [opeServer] VARCHAR(512);
                               UPDATE WebAPI_Pdv_Prm SET opeServer = '" & dbServerName & "';"
                    ' The ope server and licence pair follows the add-and-fill pattern.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                If dtSchema.Select("COLUMN_NAME = 'opeLic' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [opeLic] VARCHAR(6);
                               UPDATE WebAPI_Pdv_Prm SET opeLic = '000999';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// segServer
                If dtSchema.Select("COLUMN_NAME = 'segServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [segServer] VARCHAR(512);
                               UPDATE WebAPI_Pdv_Prm SET segServer = '" & dbServerName & "';"
                    ' segServer, webServer and appServer are filled with the host-based server
                    ' string and have no licence column.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// webServer
                If dtSchema.Select("COLUMN_NAME = 'webServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [webServer] VARCHAR(512);
                               UPDATE WebAPI_Pdv_Prm SET webServer = '" & dbServerName & "';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// saveUploadRepsFiles
                If dtSchema.Select("COLUMN_NAME = 'saveUploadRepsFiles' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [saveUploadRepsFiles] INTEGER DEFAULT 0;"
                    ' saveUploadRepsFiles starts at 0.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// appServer
                If dtSchema.Select("COLUMN_NAME = 'appServer' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [appServer] VARCHAR(512);
                               UPDATE WebAPI_Pdv_Prm SET appServer = '" & dbServerName & "';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// webOrdersDemo
                If dtSchema.Select("COLUMN_NAME = 'webOrdersDemo' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [webOrdersDemo] INTEGER DEFAULT 1;"
                    ' webOrdersDemo starts at 1.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// pdvApiUsers
                If dtSchema.Select("TABLE_NAME = 'pdvApiUsers'").Length = 0 Then
                    '/// add table
                    str_sql = "
                    PRAGMA foreign_keys = false;

                    CREATE TABLE IF NOT EXISTS [pdvApiUsers] (
                    [user] VARCHAR(4) NOT NULL,
                    [name] VARCHAR,
                    [ipaddr] VARCHAR(20),
                    [status] INTEGER DEFAULT 0,
                    [lastUpdate] DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
                    PRIMARY KEY ([user])
                    );
                    CREATE TRIGGER [UpdatelastUpdateApiUsers]
                    AFTER UPDATE
                    ON [pdvApiUsers]
                    FOR EACH ROW
                    WHEN NEW.lastUpdate <= OLD.lastUpdate
                    BEGIN
                        update pdvApiUsers set lastUpdate=CURRENT_TIMESTAMP where user=OLD.user;
                    END;

                    PRAGMA foreign_keys = true;"
                    ' pdvApiUsers is keyed by the user code and carries the same lastUpdate
                    ' trigger logic as rappiTerminals under its own trigger name, since trigger
                    ' names must be unique within a database.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    dtSchema = cnx.GetSchema("Columns")
                End If
                '/// pdvApiServerSignOn
                If dtSchema.Select("COLUMN_NAME = 'pdvApiServerSignOn' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [pdvApiServerSignOn] INTEGER DEFAULT 1;"
                    ' pdvApiServerSignOn starts at 1.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// pdvApiTerminals
                If dtSchema.Select("TABLE_NAME = 'pdvApiTerminals'").Length = 0 Then
                    '/// add table
                    str_sql = "
                    PRAGMA foreign_keys = false;

                    CREATE TABLE IF NOT EXISTS [pdvApiTerminals] (
                    [terminal] VARCHAR(3) NOT NULL,
                    [ipaddr] VARCHAR(20),
                    [status] INTEGER DEFAULT 0,
                    [lastUpdate] DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
                    PRIMARY KEY ([terminal])
                    );
                    CREATE TRIGGER [UpdatelastUpdateApiTerminal]
                    AFTER UPDATE
                    ON [pdvApiTerminals]
                    FOR EACH ROW
                    WHEN NEW.lastUpdate <= OLD.lastUpdate
                    BEGIN
                        update pdvApiTerminals set lastUpdate=CURRENT_TIMESTAMP where terminal=OLD.terminal;
                    END;

                    PRAGMA foreign_keys = true;"
                    ' pdvApiTerminals uses the same key and trigger pattern as rappiTerminals. No
                    ' refresh follows in this block because the unconditional refresh comes next.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                ' This refresh runs on every call. It covers the pdvApiTerminals table above and
                ' every column added so far, so the checks after it work from a current snapshot.
                dtSchema = cnx.GetSchema("Columns")

                If dtSchema.Select("COLUMN_NAME = 'bolLocReports' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolLocReports] INTEGER DEFAULT 0;"
                    ' bolLocReports starts at 0.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '///pdvLoc
                If dtSchema.Select("TABLE_NAME = 'pdvLoc'").Length = 0 Then
                    '/// add table
                    str_sql = "CREATE TABLE IF NOT EXISTS [pdvLoc] (
                    [id] INTEGER PRIMARY KEY ASC AUTOINCREMENT NOT NULL,
                    [cliente] INTEGER,
                    [localizacion] INTEGER,
                    [descripcion] VARCHAR(60)
                    );
                    CREATE UNIQUE INDEX pdvLoc_idx ON [ pdvLoc ] ( [ cliente ] ASC, [ localizacion ] ASC );"
                    ' The script that runs drops any pdvLoc and recreates it empty, with a unique
                    ' index on cliente plus localizacion; inserting a second row with the same
                    ' pair then fails. This block is reached only when no column rows for pdvLoc
                    ' were found, so the drop meets no existing table.
                    str_sql = "
PRAGMA foreign_keys = false;
DROP TABLE IF EXISTS ""pdvLoc"";
CREATE TABLE ""pdvLoc"" (
  ""id"" INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT,
  ""cliente"" INTEGER,
  ""localizacion"" INTEGER,
  ""descripcion"" VARCHAR(60)
);
CREATE UNIQUE INDEX ""pdvLoc_idx""
ON ""pdvLoc"" (
  ""cliente"" ASC,
  ""localizacion"" ASC
);
PRAGMA foreign_keys = true;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    ' Refresh so the recreated pdvLoc counts as present.
                    dtSchema = cnx.GetSchema("Columns")
                End If
                If dtSchema.Select("COLUMN_NAME = 'bolShowLocReports' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolShowLocReports] INTEGER DEFAULT 0;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                ' bolSaveDailyStats starts at 0.
                If dtSchema.Select("COLUMN_NAME = 'bolSaveDailyStats' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolSaveDailyStats] INTEGER DEFAULT 0;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                ' bolAppSales starts at 1.
                If dtSchema.Select("COLUMN_NAME = 'bolAppSales' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolAppSales] INTEGER DEFAULT 1;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                ' bolMultiCfg starts at 0. The repsMultiCfg table created next holds the
                ' per-client rows.
                If dtSchema.Select("COLUMN_NAME = 'bolMultiCfg' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolMultiCfg] INTEGER DEFAULT 0;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// repsMultiCfg
                If dtSchema.Select("TABLE_NAME = 'repsMultiCfg'").Length = 0 Then
                    '/// add table
                    str_sql = "CREATE TABLE IF NOT EXISTS [repsMultiCfg] (
                    [id] INTEGER PRIMARY KEY ASC AUTOINCREMENT NOT NULL,
                    [date] DATETIME NOT NULL DEFAULT (DATETIME('now')),
                    [numClienteSierra] VARCHAR(6),
                    [pdvSucursal] VARCHAR(3),
                    [nombreFiscal] VARCHAR(256),
                    [enabled] INTEGER DEFAULT 1
                    );"
                    ' repsMultiCfg has an enabled flag defaulting to 1 and no unique index, so
                    ' nothing here stops two rows with the same numClienteSierra and pdvSucursal.
                    ' Its localizacion column is added further down in the same run.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    dtSchema = cnx.GetSchema("Columns")
                End If


                '/// bolAppStats
                If dtSchema.Select("COLUMN_NAME = 'bolAppStats' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolAppStats] INTEGER DEFAULT 1;"
                    ' bolAppStats starts at 1.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// repsData
                If dtSchema.Select("TABLE_NAME = 'repsData'").Length = 0 Then
                    '/// add table
                    str_sql = "

PRAGMA foreign_keys = false;

CREATE TABLE IF NOT EXISTS ""repsData"" (
  ""id"" INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT,
  ""client"" integer,
  ""suc"" integer,
  ""lastSalesDate"" DATE,
  ""lastSalesYear"" TEXT
);

CREATE UNIQUE INDEX ""repsData_idx""
ON ""repsData"" (
  ""client"",
  ""suc""
);
PRAGMA foreign_keys = true;"

                    ' repsData keeps one row per client and suc pair, enforced by its unique
                    ' index. A second plain INSERT for the same pair fails with a constraint
                    ' error.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    dtSchema = cnx.GetSchema("Columns")
                End If

                '/// repsBatch
                If dtSchema.Select("TABLE_NAME = 'repsBatch'").Length = 0 Then
                    '/// add table
                    str_sql = "CREATE TABLE IF NOT EXISTS [repsBatch] (
                    [id] INTEGER PRIMARY KEY,
                    [client] INTEGER,
                    [suc] INTEGER,
                    [starttime] VARCHAR(10),
                    [stoptime] VARCHAR(10),
                    [batch] VARCHAR(1024),
                    [status] INTEGER DEFAULT 0,
                    [date] DATETIME NOT NULL DEFAULT (DATETIME('now'))
                    );

                    CREATE UNIQUE INDEX ""repsBatch_idx""
                    ON ""repsBatch"" (
                    ""id""
                    );"
                    ' id is an INTEGER PRIMARY KEY, so it is the rowid. starttime and stoptime are
                    ' text of up to ten characters, and status starts at 0.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    dtSchema = cnx.GetSchema("Columns")
                End If
                '/// repsBatchCardex
                If dtSchema.Select("TABLE_NAME = 'repsBatchCardex'").Length = 0 Then
                    '/// add table
                    str_sql = "CREATE TABLE IF NOT EXISTS [repsBatchCardex] (
                    [id] INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT,
                    [idbatch] INTEGER,
                    [client] INTEGER,
                    [suc] INTEGER,
                    [salesdate] VARCHAR(50),
                    [status] INTEGER DEFAULT 1,
                    [date] DATETIME NOT NULL DEFAULT (DATETIME('now'))
                    );"
                    ' Rows point to a batch through idbatch only by value, since no foreign key is
                    ' declared. status starts at 1 here, while in repsBatch it starts at 0.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    dtSchema = cnx.GetSchema("Columns")
                End If

                '/// bolNewTask104
                If dtSchema.Select("COLUMN_NAME = 'bolNewTask104' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolNewTask104] INTEGER DEFAULT 0;"
                    ' bolNewTask104 starts at 0.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                '/// repsCardex
                If dtSchema.Select("TABLE_NAME = 'repsCardex'").Length = 0 Then
                    '/// add table
                    str_sql = "
                    PRAGMA foreign_keys = false;

                    CREATE TABLE IF NOT EXISTS [repsCardex] (
                    [id] INTEGER NOT NULL PRIMARY KEY,
                    [client] integer,
                    [suc] integer,
                    [created] datetime NOT NULL DEFAULT (DATETIME('now')),
                    [date] datetime NOT NULL DEFAULT (DATETIME('now')),
                    [salesdate] datetime NOT NULL,
                    [status] integer DEFAULT 0,
                    [sentdate] datetime
                    );

                    CREATE UNIQUE INDEX [repsCardex_client_suc_salesdate_idx]
                    ON [repsCardex] (
                       [client] ASC,
                       [suc] ASC,
                       [salesdate] ASC
                    );

                    PRAGMA foreign_keys = true;"
                    ' repsCardex allows one row per client, suc and salesdate; the unique index
                    ' makes a repeated insert of the same three values fail. created and date both
                    ' default to the insert time as UTC text from DATETIME('now'), and salesdate
                    ' must be supplied.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    dtSchema = cnx.GetSchema("Columns")
                End If
                '/// repsCardex filename, version
                If dtSchema.Select("COLUMN_NAME = 'filename' AND TABLE_NAME = 'repsCardex'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE repsCardex ADD COLUMN [filename] VARCHAR(255);"
                    ' filename, version, message and createdbatchid are added by separate blocks,
                    ' so a repsCardex created earlier in this run gets all four right after the
                    ' refresh above.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                If dtSchema.Select("COLUMN_NAME = 'version' AND TABLE_NAME = 'repsCardex'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE repsCardex ADD COLUMN [version] VARCHAR(50);"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                If dtSchema.Select("COLUMN_NAME = 'message' AND TABLE_NAME = 'repsCardex'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE repsCardex ADD COLUMN [message] VARCHAR(512);"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If
                If dtSchema.Select("COLUMN_NAME = 'createdbatchid' AND TABLE_NAME = 'repsCardex'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE repsCardex ADD COLUMN [createdbatchid] INTEGER DEFAULT 0;"
                    ' createdbatchid defaults to 0, so rows that predate the column read 0.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// bolAppDash
                If dtSchema.Select("COLUMN_NAME = 'bolAppDash' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    ' bolAppDash starts at 0.
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolAppDash] INTEGER DEFAULT 0;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// pdvLocSuc
                If dtSchema.Select("TABLE_NAME = 'pdvLocSuc'").Length = 0 Then
                    '/// add table

                    str_sql = "
PRAGMA foreign_keys = false;
DROP TABLE IF EXISTS ""pdvLocSuc"";
CREATE TABLE ""pdvLocSuc"" (
  ""id"" INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT,
  ""cliente"" INTEGER NOT NULL,
  ""localizacion"" VARCHAR(3),
  ""sucursal"" INTEGER NOT NULL,
  ""descripcion"" VARCHAR(80)
);
CREATE UNIQUE INDEX ""pdvLocSuc_idx""
ON ""pdvLocSuc"" (
  ""cliente"" ASC,
  ""localizacion"" ASC,
  ""sucursal"" ASC
);
PRAGMA foreign_keys = true;"

                    ' pdvLocSuc is dropped and recreated only when no column rows exist for it.
                    ' The unique index allows one row per cliente, localizacion and sucursal. Here
                    ' localizacion is three-character text, whereas pdvLoc stores it as INTEGER.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                    dtSchema = cnx.GetSchema("Columns")
                End If

                '/// bolLocSuc00
                If dtSchema.Select("COLUMN_NAME = 'bolLocSuc00' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    ' bolLocSuc00 starts at 0.
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolLocSuc00] INTEGER DEFAULT 0;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// localizacion pdv
                If dtSchema.Select("COLUMN_NAME = 'localizacion' AND TABLE_NAME = 'repsMultiCfg'").Length = 0 Then

                    ' repsMultiCfg gains localizacion as VARCHAR(3), like pdvLocSuc.localizacion,
                    ' and existing rows read '0'.
                    str_sql = "ALTER TABLE repsMultiCfg ADD COLUMN [localizacion] VARCHAR(3) DEFAULT '0';"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()

                End If

                '/// TimesRunning
                If dtSchema.Select("COLUMN_NAME = 'timesRunning' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [timesRunning] INTEGER DEFAULT 0;"
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// TaskInterval
                If dtSchema.Select("COLUMN_NAME = 'taskInterval' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [taskInterval] INTEGER DEFAULT 5;"
                    ' taskInterval defaults to 5 in every existing row.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                '/// bolRfcOnlyErrorCode
                If dtSchema.Select("COLUMN_NAME = 'bolRfcOnlyErrorCode' AND TABLE_NAME = 'WebAPI_Pdv_Prm'").Length = 0 Then
                    '/// add column
                    str_sql = "ALTER TABLE WebAPI_Pdv_Prm ADD COLUMN [bolRfcOnlyErrorCode] INTEGER DEFAULT 0;"
                    ' bolRfcOnlyErrorCode starts at 0.
                    cmd.CommandText = str_sql
                    cmd.ExecuteNonQuery()
                End If

                ' The connection is closed before the two catalog checks. Those checks run only
                ' when every migration block completed, because an exception in any block jumps to
                ' the catch and skips both.
                cnx.Close()

                '///---------------------------------------------------------------------------------------------------
                '/// CFDI USOS
                '///---------------------------------------------------------------------------------------------------
                CheckUsoCFDI()

                '///---------------------------------------------------------------------------------------------------
                '/// Regimen Fiscal
                '///---------------------------------------------------------------------------------------------------
                CheckRegimenFiscal()

            Catch ex As Exception
                ' The logged str_sql is the statement that was running, or, for a failure in a
                ' schema lookup, the last statement assigned before it.
                WriteErrorLog("CreateSQLiteDatabase Tables, str_sql: " & str_sql & " - " & ex.Message, False, Nothing)
                ' Closes the connection left open when a block failed midway.
                cnx.Close()
            End Try

            ' Reached both on success and after a logged migration failure, so True does not mean
            ' every change was applied. The next call retries whatever is still missing.
            Return True
        Catch ex As Exception
            ' Logged with the last SQL text, which is still the initial text when the failure
            ' comes before any statement was built.
            WriteErrorLog("CreateSQLiteDatabase " & str_sql & " - " & ex.Message, False, Nothing)
            ' False here means something outside the two inner handlers failed, for example the
            ' host-name lookup or CreateFile.
            Return False
        End Try

    End Function


End Module
