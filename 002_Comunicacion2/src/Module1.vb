' Converts data between a SQL Server Compact database (.sdf) and an Access database (.mdb), and
' moves files to and from a device connected through RAPI. Main picks the direction and the file
' paths. It takes them from command-line switches or, with no arguments, from the files in the
' working folder. It may copy the device file first, then opens both shared connections, detects
' the SDF's date order with FormatoFechaBaseDatos and runs one transformation. Direction "0"
' rebuilds each FAW table of the SDF in the MDB under a PDA suffix. Direction "1" recreates a
' fixed set of FAW tables in the SDF and fills them from the MDB tables of the same names. The
' connections, the detected date order, the error text and the spinner counter are module fields,
' so date detection must run after the SDF connection opens and before any date is formatted.
Imports System.Data.OleDb
Imports OpenNETCF.Desktop.Communication
Imports System.IO

Module Module1
    ''' <summary>
    ''' Connection to the SDF file that every SQL Server Compact command in this module runs on.
    ''' Main opens it before either transformation and closes it afterwards.
    ''' </summary>
    Dim VCConexionPDA As New System.Data.SqlServerCe.SqlCeConnection
    ''' <summary>
    ''' Jet OLEDB connection to the MDB file. Main opens and closes it around the transformation
    ''' together with the SDF connection.
    ''' </summary>
    Dim VCConexionPDAAccess As New OleDbConnection
    ''' <summary>
    ''' Index 0-5 of the date order found by FormatoFechaBaseDatos. FFecha reads it to lay out each
    ''' date literal, so it must be set before ProcesoTransformacion_MDB_a_SDF runs.
    ''' </summary>
    Dim VGTipoFormatoFechaBaseDatos As Integer
    ''' <summary>
    ''' Paths of the SDF and MDB files. Main clears them at the start, then fills them from the
    ''' switches or from fixed names. An empty value keeps the conversion block in Main from
    ''' running.
    ''' </summary>
    Public VCRutaSDF As String
    Public VCRutaMDB As String
    ''' <summary>
    ''' Text written to ComLog.txt at the end of Main. Most failing steps replace it with their own
    ''' message, while FormatoFechaBaseDatos appends to it.
    ''' </summary>
    Dim VCError As String
    'Contador
    Dim VCContador As Integer

    'Maquinas
    Dim WithEvents VCMaqZip As New AxValdaNex.AxMaqZip


    ''' <summary>
    ''' With no arguments, the files present choose the run. Any *.agc file leads to an import
    ''' offer; otherwise PDA Access.mdb leads to an export offer; with neither, only the id.txt
    ''' fetch and the new-client window run before the program ends. With arguments, each
    ''' "-NAME:value" switch sets one option.
    ''' </summary>
    Sub Main(ByVal args() As String)
        ' Every file name used below (*.agc, PDA Access.mdb, id.txt, ComLog.txt) is
        ' relative to this folder.
        Console.WriteLine(CurDir)
        ' Held as a String: "1" means MDB to SDF and "0" means SDF to MDB. The Integer values 1
        ' and 0 assigned below convert to those strings.
        Dim VITipoTransformacion As String = ""
        Dim VIHacerCopia As Boolean = False
        ' Set only by the two prompts in the no-argument path. It gates the final window and the
        ' removal of id.txt at the end.
        Dim VIBorrarPreguntar As Boolean
        Dim VIDevolverID As Boolean
        VIDevolverID = False 'ahora se pregunta la opcion

        VCRutaSDF = ""
        VCRutaMDB = ""
        If args.Length = 0 Then
            ' Dir with a wildcard returns the first matching name or an empty string, so comparing
            ' it with "" tests whether any .agc file exists.
            If Dir("*.agc") > "" Then
                VCRutaMDB = ""
                VCRutaSDF = ""
                ' Both paths were cleared just above, so the check after this window passes only
                ' if they were filled while the window was created and disposed.
                Dim VEDescomprimir As New Ventana(1)
                VEDescomprimir.Dispose()
                If VCRutaMDB > "" And VCRutaSDF > "" Then
                    If MsgBox("¿Desea IMPORTAR los fichero a la PDA?", vbYesNo) = vbYes Then
                        VITipoTransformacion = 1
                        VIHacerCopia = False
                        VIDevolverID = False
                        VIBorrarPreguntar = True
                    End If
                End If
            ElseIf Dir("PDA Access.mdb") > "" Then
                ' Answering yes fixes both file names, sets direction "0" and asks for id.txt to
                ' be fetched. Answering no leaves the paths empty, so the conversion block below
                ' is skipped.
                If MsgBox("¿Desea EXPORTAR los fichero de la PDA?", vbYesNo) = vbYes Then
                    VCRutaMDB = "PDA Access.mdb"
                    VCRutaSDF = "AGC00PDA.sdf"
                    VITipoTransformacion = 0
                    VIHacerCopia = False
                    VIDevolverID = True
                    VIBorrarPreguntar = True
                End If
            Else
                ' End stops the process at the close of this branch, so ComLog.txt is not written
                ' on this path.
                MsgBox("Falta Archivo Auxiliar, Se enviaran solo los archivos de Alta de PDA")
                DevolverID()
                Dim VENuevoCliente As New Ventana(3)
                VENuevoCliente.Dispose()
                End
            End If
        Else
            ' Arguments that do not start with "-" or contain no colon are skipped, so the ID
            ' switch only takes effect when written as "-ID:" with any value.
            For VINumeroArgumento = 0 To args.Length - 1
                Dim VITextoArgumento As String = args(VINumeroArgumento)
                If Left(VITextoArgumento, 1) = "-" Then
                    ' InStr finds the first colon only. For example, "-bsdf:C:\datos\x.sdf" has
                    ' its colon at position 6. The name becomes "bsdf", upper-cased to BSDF for
                    ' matching, and the value keeps the drive colon as "C:\datos\x.sdf".
                    Dim VIPosicionDosPuntos As Integer = InStr(VITextoArgumento, ":", CompareMethod.Binary)
                    If VIPosicionDosPuntos > 0 Then
                        Dim VICampo As String = Left(VITextoArgumento, VIPosicionDosPuntos - 1)
                        VICampo = Mid(VICampo, 2)
                        VITextoArgumento = Mid(VITextoArgumento, VIPosicionDosPuntos + 1)
                        Select Case UCase(VICampo)
                            Case "BSDF"
                                VCRutaSDF = VITextoArgumento

                                ' A path that Dir cannot find is cleared, which later keeps the
                                ' conversion from running.
                                If Dir(VCRutaSDF) > "" Then
                                Else
                                    VCRutaSDF = ""
                                End If
                            Case "BMDB"
                                VCRutaMDB = VITextoArgumento

                                If Dir(VCRutaMDB) > "" Then
                                Else
                                    VCRutaMDB = ""
                                End If
                            Case "TIPO"
                                ' The value is kept as given. Only "1" and "0" select a
                                ' transformation; other non-empty text still opens both
                                ' connections but runs neither transformation.
                                VITipoTransformacion = VITextoArgumento
                            Case "NOCOPIAR"
                                ' ValorCadena returns 0 for text that cannot be converted, so only
                                ' a value equal to 1 sets the flag to True.
                                If ValorCadena(VITextoArgumento) = 1 Then
                                    VIHacerCopia = True
                                Else
                                    VIHacerCopia = False
                                End If
                            Case "ID"
                                VIDevolverID = True
                        End Select
                    End If
                End If
            Next
        End If

        ' With the ID option, id.txt is fetched from the device first and the direction stays as
        ' given. Without it, an empty direction becomes "0".
        If VIDevolverID = True Then
            DevolverID()
        Else
            If VITipoTransformacion = "" Then
                VITipoTransformacion = "0"
            End If
        End If

        ' While the flag is False, direction "0" first pulls the SDF named by VCRutaSDF from the
        ' device, so the export reads the device's current copy.
        If VIHacerCopia = False Then
            If VITipoTransformacion = "0" Then
                CopiarArchivo(VITipoTransformacion)
            End If
        End If

        ' Both paths must be non-empty and name existing files, and a direction must be set,
        ' before either connection is opened.
        If Dir(VCRutaSDF) > "" And Dir(VCRutaMDB) > "" And VITipoTransformacion > "" And VCRutaSDF > "" And VCRutaMDB > "" Then
            ' The SDF path is quoted inside the connection string, so a path containing spaces
            ' stays whole.
            Dim VIConnectionStringSDF As String = "Data Source =""" & VCRutaSDF & """;"
            VCConexionPDA.ConnectionString = VIConnectionStringSDF
            VCConexionPDA.Open()

            Dim VIConnectionStringMDB As String = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                                                   "Data Source=" & VCRutaMDB
            VCConexionPDAAccess.ConnectionString = VIConnectionStringMDB
            VCConexionPDAAccess.Open()

            ' Runs before the transformation because it queries the SDF connection opened just
            ' above, and FFecha depends on its result.
            VGTipoFormatoFechaBaseDatos = FormatoFechaBaseDatos()
            If VITipoTransformacion = "1" Then
                ProcesoTransformacion_MDB_a_SDF()
            ElseIf VITipoTransformacion = "0" Then
                ProcesoTransformacion_SDF_a_MDB()
            End If
            VCConexionPDA.Close()
            VCConexionPDAAccess.Close()

            ' For an import, the finished SDF is pushed to the device only after both connections
            ' have been closed.
            If VITipoTransformacion = "1" Then
                If VIHacerCopia = False Then
                    CopiarArchivo(VITipoTransformacion)
                End If
            End If
        Else
        End If

        ' File.CreateText replaces any earlier ComLog.txt, so the log holds only this run's
        ' VCError text, or an empty line when it was never set.
        Dim VINombreArchivoError As String = "ComLog.txt"
        Using VEficherosErrores As StreamWriter = File.CreateText(VINombreArchivoError)
            VEficherosErrores.WriteLine(VCError)
            VEficherosErrores.Close()
        End Using

        ' Runs only after an SDF-to-MDB pass started with this flag set. It removes the local
        ' id.txt fetched by DevolverID, where the fetch succeeded.
        If VIBorrarPreguntar = True Then
            ' The String direction is compared with the number 0 here, so the value "0" matches
            ' numerically.
            If VITipoTransformacion = 0 Then
                Dim VEventana As New Ventana(0)
                VEventana.Dispose()
                If Dir("id.txt") > "" Then Kill("id.txt")
            Else

            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies every SDF table whose name starts with FAW into the MDB, rebuilding each as a fresh
    ''' table. Columns come from INFORMATION_SCHEMA.COLUMNS in ordinal order and rows come from
    ''' select *. The two orders agree, so each insert can list its values by position without
    ''' naming columns.
    ''' </summary>
    Sub ProcesoTransformacion_SDF_a_MDB()
        Console.WriteLine()
        Console.WriteLine("Rellenando MDB")
        Dim VcNombreTabla As String
        Dim VcSentencia As String = "select * from INFORMATION_SCHEMA.TABLES"
        Dim VcComando As New System.Data.SqlServerCe.SqlCeCommand(VcSentencia, VCConexionPDA)
        Dim VrDataReader As System.Data.SqlServerCe.SqlCeDataReader = VcComando.ExecuteReader
        Do While VrDataReader.Read
            Console.Write(".")
            ' Resets the spinner counter for each table. This method itself writes only dots.
            VCContador = 0
            If VrDataReader("TABLE_NAME").ToString > "" Then
                VcNombreTabla = VrDataReader("TABLE_NAME").ToString
                If Left(VcNombreTabla, 3) = "FAW" Then

                    'Creamos tabla
                    'Recogeremso los datos de la estructura de la tabla
                    Dim VcNombreCampo As String
                    Dim VcTipoCampo As String
                    ' Quotes in the table name are doubled because the name is placed inside a
                    ' string literal.
                    VcSentencia = "select COLUMN_NAME , DATA_TYPE , IS_NULLABLE , CHARACTER_MAXIMUM_LENGTH , COLUMN_DEFAULT from INFORMATION_SCHEMA.COLUMNS where TABLE_NAME='" & Replace(VcNombreTabla, "'", "''") & "' order by ORDINAL_POSITION"
                    Dim VcComando2 As New System.Data.SqlServerCe.SqlCeCommand(VcSentencia, VCConexionPDA)
                    Dim VrDataReader2 As System.Data.SqlServerCe.SqlCeDataReader = VcComando2.ExecuteReader
                    ' The MDB table is named after the SDF table plus "PDA"; for example, FAW9M
                    ' becomes FAW9MPDA.
                    Dim VCNombreTablaPDA As String = VcNombreTabla & "PDA"
                    'borramos la tabla
                    VcSentencia = "Drop table " & VCNombreTablaPDA
                    Dim VcComando3 As New OleDbCommand(VcSentencia, VCConexionPDAAccess)
                    ' Dropping first makes every run rebuild the table. Error -2147217865, which
                    ' the code treats as the table not existing, is ignored. Other failures are
                    ' stored in VCError, and the create below still runs.
                    Try
                        VcComando3.ExecuteNonQuery()
                    Catch e As System.Data.OleDb.OleDbException
                        If e.ErrorCode = -2147217865 Then
                            'Solo analizamos si existe la tabla
                        Else
                            VCError = "Error no esperado 1"
                        End If
                    Catch g As Exception
                        VCError = "Error no esperado 2"
                    End Try


                    VcSentencia = " Create Table " & VCNombreTablaPDA & "("
                    'Rellenamos los datos de la estructura de la tabla
                    Dim VI As Integer
                    VI = 0
                    Do While VrDataReader2.Read
                        ' A comma goes before every column except the first, so the list inside
                        ' the parentheses never starts with one.
                        If VI > 0 Then
                            VcSentencia = VcSentencia & ","
                        End If
                        VcNombreCampo = VrDataReader2.GetValue(0)
                        VcTipoCampo = VrDataReader2.GetValue(1)
                        If VrDataReader2.GetValue(2) <> "NO" Then
                            VcSentencia = VcSentencia
                        End If
                        VcSentencia = VcSentencia & " [" & VcNombreCampo & "] "
                        ' An nvarchar column with CHARACTER_MAXIMUM_LENGTH 40 becomes Char(40).
                        ' int, money, datetime, float and ntext map to Jet names, and any other
                        ' DATA_TYPE text is passed through unchanged.
                        Select Case VcTipoCampo
                            Case "int", "Int32", "Int"
                                VcSentencia = VcSentencia & " Int"
                            Case "String", "nvarchar"
                                VcSentencia = VcSentencia & " Char(" & VrDataReader2.GetValue(3) & ")"
                            Case "ntext"
                                VcSentencia = VcSentencia & " ntext "
                            Case "money"
                                VcSentencia = VcSentencia & " money"
                            Case "datetime"
                                VcSentencia = VcSentencia & " DateTime"
                            Case "float"
                                VcSentencia = VcSentencia & " Float"
                            Case Else
                                VcSentencia = VcSentencia & " " & VcTipoCampo
                        End Select
                        ' A NOT NULL column gets NOT NULL and a DEFAULT only when COLUMN_DEFAULT
                        ' holds a value, pasted as read. A NOT NULL column without a default gets
                        ' no null clause, and every nullable column is declared NULL.
                        If VrDataReader2.GetValue(2) = "NO" And VrDataReader2.IsDBNull(4) = False Then
                            VcSentencia = VcSentencia & " NOT NULL DEFAULT " & VrDataReader2.GetValue(4)
                        ElseIf VrDataReader2.GetValue(2) = "NO" Then
                        Else
                            VcSentencia = VcSentencia & " NULL"
                        End If
                        VI = VI + 1
                    Loop
                    VcSentencia = VcSentencia & ")"
                    'Ejecutamos la escritura de la tabla
                    VcComando3 = New OleDbCommand(VcSentencia, VCConexionPDAAccess)
                    ' A failure of this create is not caught inside this method.
                    VcComando3.ExecuteNonQuery()

                    VrDataReader2.Close()

                    'Creamos los datos de la tabla
                    VcSentencia = "select * from " & VcNombreTabla
                    VcComando2 = New System.Data.SqlServerCe.SqlCeCommand(VcSentencia, VCConexionPDA)
                    VrDataReader2 = VcComando2.ExecuteReader
                    Do While VrDataReader2.Read()
                        VcSentencia = "insert into " & VCNombreTablaPDA & " VALUES("
                        ' Each value is written from its column position. For example, a row 5,
                        ' NULL, x in FAW1T becomes "insert into FAW1TPDA VALUES('5',NULL,'x')".
                        For VI = 0 To VrDataReader2.FieldCount - 1
                            If VI > 0 Then
                                VcSentencia = VcSentencia & ","
                            End If
                            If VrDataReader2.IsDBNull(VI) Then
                                VcSentencia = VcSentencia & "NULL"
                            Else
                                ' Every non-null value is sent as quoted text from ToString, which
                                ' follows the current culture, with quotes doubled; the text d'Or
                                ' becomes 'd''Or'. Jet converts the text to the column type.
                                VcSentencia = VcSentencia & "'" & Replace(VrDataReader2.GetValue(VI).ToString, "'", "''") & "'"
                            End If

                        Next
                        VcSentencia = VcSentencia & ")"
                        'Ejecutamos la escritura de la tabla
                        VcComando3 = New OleDbCommand(VcSentencia, VCConexionPDAAccess)
                        VcComando3.ExecuteNonQuery()
                    Loop
                    VrDataReader2.Close()

                End If
            End If
        Loop
        VrDataReader.Close()

    End Sub

    ''' <summary>
    ''' Works in three phases on the SDF connection. It drops every FAW table, recreates the fixed
    ''' set through CrearTablasSDF, then lists the tables again and fills each FAW table from the
    ''' MDB table of the same name. Rows are read with select * and inserted by position, so each
    ''' MDB table must hold the same columns, in the same order, as the schema in CrearTablasSDF.
    ''' </summary>
    Private Sub ProcesoTransformacion_MDB_a_SDF()
        Console.WriteLine()
        Console.WriteLine("Borrando Datos Antiguos")
        Dim VcNombreTabla As String
        Dim VcSentencia As String = "select * from INFORMATION_SCHEMA.TABLES"
        Dim VcComando As New System.Data.SqlServerCe.SqlCeCommand(VcSentencia, VCConexionPDA)
        Dim VrDataReader As System.Data.SqlServerCe.SqlCeDataReader = VcComando.ExecuteReader
        Do While VrDataReader.Read
            Console.Write(".")
            VCContador = 0

            If VrDataReader("TABLE_NAME").ToString > "" Then
                VcNombreTabla = VrDataReader("TABLE_NAME").ToString
                If Left(VcNombreTabla, 3) = "FAW" Then
                    ' Every FAW table in the SDF is removed, including any that CrearTablasSDF
                    ' does not recreate, so after an import only the fixed set remains.
                    VcSentencia = "DROP TABLE " & VcNombreTabla
                    Dim VcComando2 As New System.Data.SqlServerCe.SqlCeCommand(VcSentencia, VCConexionPDA)
                    VcComando2.ExecuteNonQuery()
                End If
            End If
        Loop
        VrDataReader.Close()

        ' The listing below runs after this call, so it sees exactly the FAW tables just created.
        CrearTablasSDF()

        Console.WriteLine()
        Console.WriteLine("Rellenando SDF")

        VcSentencia = "select * from INFORMATION_SCHEMA.TABLES"
        VcComando = New System.Data.SqlServerCe.SqlCeCommand(VcSentencia, VCConexionPDA)
        VrDataReader = VcComando.ExecuteReader
        Do While VrDataReader.Read
            Console.Write(".")
            VCContador = 0

            If VrDataReader("TABLE_NAME").ToString > "" Then
                VcNombreTabla = VrDataReader("TABLE_NAME").ToString
                If Left(VcNombreTabla, 3) = "FAW" Then

                    VcSentencia = "select * from " & VcNombreTabla
                    Dim VcComando2 As New System.Data.OleDb.OleDbCommand(VcSentencia, VCConexionPDAAccess)
                    Dim VrDataReader2 As System.Data.OleDb.OleDbDataReader = VcComando2.ExecuteReader
                    Do While VrDataReader2.Read
                        ' Advances the console spinner once per row read from the MDB.
                        Contador()
                        Dim VI As Integer
                        ' No column list is given, so values must follow the SDF column order
                        ' exactly.
                        VcSentencia = "insert into " & VcNombreTabla & " VALUES("
                        For VI = 0 To VrDataReader2.FieldCount - 1
                            If VI > 0 Then
                                VcSentencia = VcSentencia & ","
                            End If
                            If VrDataReader2.IsDBNull(VI) Then
                                ' A null source value is sent as NULL for a date (the fixed schema's
                                ' dates are nullable), as 0, the number columns' default, for a
                                ' number, and as an empty string literal otherwise.
                                Select Case VrDataReader2.GetFieldType(VI).FullName
                                    Case "System.DateTime"
                                        VcSentencia = VcSentencia & "NULL"
                                    Case "System.Decimal", "System.Int32", "System.Double"
                                        VcSentencia = VcSentencia & "0"
                                    Case Else
                                        VcSentencia = VcSentencia & "''"
                                End Select
                            Else
                                Select Case VrDataReader2.GetFieldType(VI).FullName
                                    Case "System.DateTime"
                                        Dim VIFecha As String = ""
                                        ' A date of 5 March 2023 gives "05/03/23", because
                                        ' Right("00" & 2023, 2) keeps the last two year digits.
                                        ' FFecha then reorders it for the detected format.
                                        VIFecha = VIFecha & Right("00" & VrDataReader2.GetDateTime(VI).Day, 2)
                                        VIFecha = VIFecha & "/" & Right("00" & VrDataReader2.GetDateTime(VI).Month, 2)
                                        VIFecha = VIFecha & "/" & Right("00" & VrDataReader2.GetDateTime(VI).Year, 2)
                                        VcSentencia = VcSentencia & "" & FFecha(VIFecha) & ""
                                    Case "System.Decimal", "System.Int32", "System.Double"
                                        ' ValorSQL sends numbers as unquoted literals with a dot
                                        ' as the decimal separator.
                                        VcSentencia = VcSentencia & "" & ValorSQL(VrDataReader2.GetValue(VI).ToString) & ""
                                    Case "System.String"
                                        ' Strings are trimmed, and each quote becomes "' +
                                        ' nchar(39) + '". The check below then finds that text, so
                                        ' such a row is not executed.
                                        VcSentencia = VcSentencia & "'" & Replace(Trim(VrDataReader2.GetValue(VI).ToString), "'", "' + nchar(39) + '") & "'"
                                    Case Else
                                        VcSentencia = VcSentencia & "'" & Replace(VrDataReader2.GetValue(VI).ToString(), "'", "''") & "'"
                                End Select
                            End If
                        Next
                        VcSentencia = VcSentencia & ")"
                        Dim VcComando3 As New System.Data.SqlServerCe.SqlCeCommand(VcSentencia, VCConexionPDA)
                        ' Statements containing the nchar(39) splice are passed over; all others
                        ' run inside the Try.
                        If InStr(VcSentencia, "' + nchar(39) + '") > 0 Then
                            'Esto tiene que ser que nos encontramos en la DESCRIPCION2 FAWMRND.DBo
                        Else
                            ' Other failed inserts, such as a repeated primary key in the fixed
                            ' SDF schema, drop that row and are logged.
                            Try
                                VcComando3.ExecuteNonQuery()
                            Catch ex As Exception
                                VCError = "Error al insertar en " & VcNombreTabla & ": " & ex.Message
                            End Try
                        End If
                    Loop
                    VrDataReader2.Close()
                End If
            End If
        Loop
        VrDataReader.Close()

    End Sub
    ''' <summary>
    ''' Creates the eight FAW tables of the SDF with fixed columns, types, NOT NULL defaults and a
    ''' primary key constraint named after the table plus "_I01". Each CREATE runs through
    ''' ExecuteReader, the reader is closed at once, and a dot is printed. The tables must not exist
    ''' yet, which the drop phase of ProcesoTransformacion_MDB_a_SDF ensures.
    ''' </summary>
    Private Sub CrearTablasSDF()
        Dim VcNombreTabla As String
        Dim VCSentencia As String
        Dim VcComando As System.Data.SqlServerCe.SqlCeCommand
        Dim VrDataReader As System.Data.SqlServerCe.SqlCeDataReader


        Console.WriteLine()
        Console.WriteLine("Creando Base Datos")
        VcNombreTabla = "FAW1T"
        VCSentencia = ""
        VCSentencia = VCSentencia & " Create Table " & VcNombreTabla & "("
        ' Número is the key of FAW1T, so of two MDB rows with the same number only the first can
        ' be inserted.
        VCSentencia = VCSentencia & " [Número] Int NOT NULL CONSTRAINT " & VcNombreTabla & "_I01 PRIMARY KEY "
        VCSentencia = VCSentencia & ", [Nombre]  nvarchar(40) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Nombre (Cont)]  nvarchar(40) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Contacto]  nvarchar(26) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [CIF/DNI]  nvarchar(14) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Domicilio]  nvarchar(40) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Domicilio (Cont)]  nvarchar(40) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Cód#Postal]  nvarchar(7) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Población]  nvarchar(40) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Provincia]  nvarchar(40) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [País]  nvarchar(20) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Teléfonos]  nvarchar(19) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Fax]  nvarchar(15) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [EMail]  nvarchar(40) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Cód#Alfanumérico]  nvarchar(8) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Rec#Equiv#]  nvarchar(1) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Forma Pago]  Int NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Expediente]  ntext  NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Tarifa]  Int NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Descuento]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ")"
        VcComando = New System.Data.SqlServerCe.SqlCeCommand(VCSentencia, VCConexionPDA)
        VrDataReader = VcComando.ExecuteReader
        VrDataReader.Close()
        Console.Write(".")

        VcNombreTabla = "FAW1X"
        VCSentencia = ""
        VCSentencia = VCSentencia & " Create Table " & VcNombreTabla & "("
        ' FAW1X, FAW28 and FAW2X are keyed on a money column named XVACIO1. FAW2E and FAW4A use an
        ' nvarchar(20) XVACIO1 as their key.
        VCSentencia = VCSentencia & "[XVACIO1]  money NOT NULL CONSTRAINT " & VcNombreTabla & "_I01 PRIMARY KEY "
        VCSentencia = VCSentencia & ", [Ref#Documento]  nvarchar(10) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Librado]  Int NOT NULL DEFAULT 0"
        ' Dates are nullable throughout this schema, which matches the fill loop sending NULL for
        ' a missing date. Comentarios in FAW1X is the one other nullable column.
        VCSentencia = VCSentencia & ", [Fecha de Expedición]  DateTime NULL"
        VCSentencia = VCSentencia & ", [Fecha de Servido]  DateTime NULL"
        VCSentencia = VCSentencia & ", [Clave de Estado]  Int NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Domicilio de Envío]  Int NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Forma de Pago]  Int NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Neto s/dto#]  money NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [P#Dto1]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [P#Dto2]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [P#Dto3]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Imp#Dto]  money NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Gastos de Envío]  money NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [P#IVA G#Envío]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Impte#IVA]  money NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Impte#Rec#Equiv#]  money NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [P#IRPF]  money NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Descuadre IVA]  money NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Imp#Total]  money NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Imp#Pendiente de Cobro]  money NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Comentarios]  ntext  NULL"
        VCSentencia = VCSentencia & ")"
        VcComando = New System.Data.SqlServerCe.SqlCeCommand(VCSentencia, VCConexionPDA)
        VrDataReader = VcComando.ExecuteReader
        VrDataReader.Close()
        Console.Write(".")

        VcNombreTabla = "FAW28"
        VCSentencia = ""
        VCSentencia = VCSentencia & " Create Table " & VcNombreTabla & "("
        VCSentencia = VCSentencia & "[XVACIO1]  money NOT NULL CONSTRAINT " & VcNombreTabla & "_I01 PRIMARY KEY "
        VCSentencia = VCSentencia & ", [Línea 1]  nvarchar(40) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Línea 2]  nvarchar(40) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Línea 3]  nvarchar(40) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Línea 4]  nvarchar(40) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ")"
        VcComando = New System.Data.SqlServerCe.SqlCeCommand(VCSentencia, VCConexionPDA)
        VrDataReader = VcComando.ExecuteReader
        VrDataReader.Close()
        Console.Write(".")

        VcNombreTabla = "FAW2E"
        VCSentencia = ""
        VCSentencia = VCSentencia & " Create Table " & VcNombreTabla & "("
        VCSentencia = VCSentencia & "[XVACIO1]  nvarchar(20) NOT NULL CONSTRAINT " & VcNombreTabla & "_I01 PRIMARY KEY "
        VCSentencia = VCSentencia & ", [Alm/Dep]  Int NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Referencia]  nvarchar(12) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Ex/CD]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ")"
        VcComando = New System.Data.SqlServerCe.SqlCeCommand(VCSentencia, VCConexionPDA)
        VrDataReader = VcComando.ExecuteReader
        VrDataReader.Close()
        Console.Write(".")

        VcNombreTabla = "FAW2X"
        VCSentencia = ""
        VCSentencia = VCSentencia & " Create Table " & VcNombreTabla & "("
        VCSentencia = VCSentencia & "[XVACIO1]  money NOT NULL CONSTRAINT " & VcNombreTabla & "_I01 PRIMARY KEY "
        VCSentencia = VCSentencia & ", [Ref#Mercancía]  nvarchar(12) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Cantidad CD]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [P#Unitario]  money NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [A#Origen]  Int NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [P#IVA]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [P#EQUI]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [P#DTO1]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [P#DTO2]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Cant#Servida]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [XVACIO45]  Int NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Descripción]  ntext  NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Comentarios]  ntext  NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ")"
        VcComando = New System.Data.SqlServerCe.SqlCeCommand(VCSentencia, VCConexionPDA)
        VrDataReader = VcComando.ExecuteReader
        VrDataReader.Close()
        Console.Write(".")

        VcNombreTabla = "FAW4A"
        VCSentencia = ""
        VCSentencia = VCSentencia & " Create Table " & VcNombreTabla & "("
        VCSentencia = VCSentencia & "[XVACIO1]  nvarchar(20) NOT NULL CONSTRAINT " & VcNombreTabla & "_I01 PRIMARY KEY "
        VCSentencia = VCSentencia & ", [Autor]  Int NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Referencia]  nvarchar(12) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ")"
        VcComando = New System.Data.SqlServerCe.SqlCeCommand(VCSentencia, VCConexionPDA)
        VrDataReader = VcComando.ExecuteReader
        VrDataReader.Close()
        Console.Write(".")

        VcNombreTabla = "FAW9M"
        VCSentencia = ""
        VCSentencia = VCSentencia & " Create Table " & VcNombreTabla & "("
        ' FAW9M is keyed on Ref#Principal, and FAWRND below is keyed on Referencia.
        VCSentencia = VCSentencia & "[Ref#Principal]  nvarchar(12) NOT NULL CONSTRAINT " & VcNombreTabla & "_I01 PRIMARY KEY "
        VCSentencia = VCSentencia & ", [Ref#Auxiliar]  nvarchar(20) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Marca]  nvarchar(20) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Descripción]  nvarchar(40) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Descripción (Cont)]  nvarchar(40) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Descripción2]  nvarchar(40) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [PVP0 s/IVA]  money NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Dto#PVP0]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [PVP1 s/IVA]  money NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Dto#PVP1]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [PVP2 s/IVA]  money NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Dto#PVP2]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [PVP3 s/IVA]  money NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Dto#PVP3]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Tipo IVA]  Int NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Fecha Alta]  DateTime NULL"
        VCSentencia = VCSentencia & ", [Peso]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Contraseña]  nvarchar(5) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Edición]  nvarchar(5) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Impte#Vta#Total]  money NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Impte#Vta#Mes]  money NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Uds#Vta#Total]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Uds#Vta#Mes]  Float NOT NULL DEFAULT 0"
        VCSentencia = VCSentencia & ", [Expediente]  ntext NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ")"
        VcComando = New System.Data.SqlServerCe.SqlCeCommand(VCSentencia, VCConexionPDA)
        VrDataReader = VcComando.ExecuteReader
        VrDataReader.Close()
        Console.Write(".")

        VcNombreTabla = "FAWRND"
        VCSentencia = ""
        VCSentencia = VCSentencia & " Create Table " & VcNombreTabla & "("
        VCSentencia = VCSentencia & "[Referencia]  nvarchar(12) NOT NULL CONSTRAINT " & VcNombreTabla & "_I01 PRIMARY KEY "
        VCSentencia = VCSentencia & ", [Descripción]  nvarchar(40) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Valor]  nvarchar(12) NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ", [Texto Memo]  ntext  NOT NULL DEFAULT ''"
        VCSentencia = VCSentencia & ")"
        VcComando = New System.Data.SqlServerCe.SqlCeCommand(VCSentencia, VCConexionPDA)
        VrDataReader = VcComando.ExecuteReader
        VrDataReader.Close()
        Console.Write(".")

    End Sub

    ''' <summary>
    ''' Copies one file between the working folder and the device through RAPI: direction "1" pushes
    ''' and "0" pulls. With no names given, it moves the SDF named by VCRutaSDF, and a push first
    ''' pulls the device's ID.txt. With names given, it copies the local file VIArchivoOrdenador to
    ''' or from VIArchivoPDA beside the device program. Problems found on the way are reported
    ''' through VCError.
    ''' </summary>
    Sub CopiarArchivo(ByVal VITipoTransformacion As String, Optional ByVal VIArchivoOrdenador As String = "", Optional ByVal VIArchivoPDA As String = "")
        Console.WriteLine()
        Console.WriteLine("Copiando Archivo")
        Dim VIArchivoNuevo As Boolean
        If VIArchivoPDA = "" And VIArchivoOrdenador = "" Then
            VIArchivoNuevo = True
        Else
            VIArchivoNuevo = False
        End If
        Dim VINombreArchivo As String
        Dim VIRutaArchivoOrigen As String
        If VIArchivoNuevo = True Then
            VINombreArchivo = Path.GetFileName(VCRutaSDF)
            VIRutaArchivoOrigen = VCRutaSDF
        Else
            VINombreArchivo = VIArchivoPDA
            VIRutaArchivoOrigen = VIArchivoOrdenador
        End If

        ' The RAPI object is disposed on both branches but disconnected only on the branch that
        ' connected.
        Dim VIRapi As New RAPI

        If VIRapi.DevicePresent = True Then
            VIRapi.Connect()

            Dim VIRuta_Programa_Archivo_Final As String = ""

            ' The first search reads the target of a shortcut named AGCPDA* in the device's
            ' Programs folder.
            Dim VIRutaPrograma As String = VIRapi.GetDeviceSystemFolderPath(SystemFolders.Programs)

            Dim VIListadoArchivos As OpenNETCF.Desktop.Communication.FileList = VIRapi.EnumFiles(VIRutaPrograma & "\AGCPDA*.*")

            Dim VIExisteArchivo As Boolean
            If IsNothing(VIListadoArchivos) = False Then
                If VIListadoArchivos.Count > 0 Then
                    VIRuta_Programa_Archivo_Final = VIRapi.GetDeviceShortcutTarget(VIRutaPrograma & "\" & VIListadoArchivos.Item(0).FileName)
                    'Quitamos el primer caracter puesto que siempre es un || y dos caracteres mas al final
                    VIRuta_Programa_Archivo_Final = Mid(VIRuta_Programa_Archivo_Final, 2)
                    VIRuta_Programa_Archivo_Final = Left(VIRuta_Programa_Archivo_Final, Len(VIRuta_Programa_Archivo_Final) - 2)
                    VIExisteArchivo = VIRapi.DeviceFileExists(VIRuta_Programa_Archivo_Final)
                End If
            End If

            ' The fallbacks try "\Archivos de Programa\AGCPDA" and then "\Program Files\AGCPDA".
            ' Each runs only while no program file has been confirmed.
            If VIExisteArchivo = False Then
                VIRutaPrograma = "\Archivos de Programa"
                VIListadoArchivos = VIRapi.EnumFiles(VIRutaPrograma & "\AGCPDA")
                If IsNothing(VIListadoArchivos) = False Then
                    If VIListadoArchivos.Count > 0 Then
                        VIRuta_Programa_Archivo_Final = VIRutaPrograma & "\AGCPDA\AGCPDA.exe"
                        VIExisteArchivo = VIRapi.DeviceFileExists(VIRuta_Programa_Archivo_Final)
                    End If
                End If
            End If

            If VIExisteArchivo = False Then
                VIRutaPrograma = "\Program Files"
                VIListadoArchivos = VIRapi.EnumFiles(VIRutaPrograma & "\AGCPDA")
                If IsNothing(VIListadoArchivos) = False Then
                    If VIListadoArchivos.Count > 0 Then
                        VIRuta_Programa_Archivo_Final = VIRutaPrograma & "\AGCPDA\AGCPDA.exe"
                        VIExisteArchivo = VIRapi.DeviceFileExists(VIRuta_Programa_Archivo_Final)
                    End If
                End If
            End If

            If VIExisteArchivo = True Then
                ' Upper-casing lets the case-sensitive Replace match "AGCPDA.EXE" whatever case
                ' the path had. For example, "\Program Files\AGCPDA\AGCPDA.exe" with the file
                ' AGC00PDA.sdf gives "\PROGRAM FILES\AGCPDA\AGC00PDA.sdf".
                VIRuta_Programa_Archivo_Final = UCase(VIRuta_Programa_Archivo_Final)
                Dim VIRutaArchivoPDA As String = Replace(VIRuta_Programa_Archivo_Final, "AGCPDA.EXE", VINombreArchivo)
                Dim VIIDPDA As String
                If VIArchivoNuevo = True Then
                    ' ID.txt is looked for beside the program only when moving the SDF. A named
                    ' copy leaves this path empty, so the extra pull is skipped.
                    VIIDPDA = Replace(VIRuta_Programa_Archivo_Final, "AGCPDA.EXE", "ID.txt")
                Else
                    VIIDPDA = ""
                End If

                If VITipoTransformacion = "1" Then
                    ' A push needs the local source file to exist; otherwise only the error text
                    ' is set.
                    If Dir(VIRutaArchivoOrigen) > "" Then
                        Try
                            If VIIDPDA > "" Then
                                If VIRapi.DeviceFileExists(VIIDPDA) Then
                                    ' id.txt is pulled into the working folder before the SDF is
                                    ' sent, overwriting any local copy.
                                    VIRapi.CopyFileFromDevice("id.txt", VIIDPDA, True)
                                End If
                            End If
                            VIRapi.CopyFileToDevice(VIRutaArchivoOrigen, VIRutaArchivoPDA, True)
                            Console.Write(".")
                        Catch ex As Exception
                            VCError = "Error al copiar hacia PDA, reinie el dispositivo"
                        End Try
                    Else
                        VCError = "Ruta Origen no encontrada"
                    End If
                ElseIf VITipoTransformacion = "0" Then
                    ' A pull needs the device file to exist, and it overwrites the local file.
                    If VIRapi.DeviceFileExists(VIRutaArchivoPDA) Then
                        Try
                            VIRapi.CopyFileFromDevice(VIRutaArchivoOrigen, VIRutaArchivoPDA, True)
                            Console.Write(".")
                        Catch ex As Exception
                            VCError = "Error al copiar desde PDA, reinie el dispositivo"
                        End Try
                    Else
                        VCError = "Archivo PDA no encontrado"
                    End If
                Else
                    VCError = "TipoTransformacion no encontrada"
                End If
            Else
                ' Reached when no program path was confirmed, so nothing is copied.
                VCError = "Ruta del programa no encontrado"
            End If

            VIRapi.Disconnect()
            VIRapi.Dispose()
        Else
            VCError = "Dispositivo desconectado"
            VIRapi.Dispose()
        End If
    End Sub
    Sub DevolverID()
        ' The Integer 0 becomes "0", a pull from the device: id.txt beside the program is copied
        ' into the local id.txt.
        CopiarArchivo(0, "id.txt", "id.txt")
    End Sub

    ''' <summary>
    ''' Turns a number's text into a SQL literal. ValorCadena parses it to a Double (0 when parsing
    ''' fails), the Double is turned back into text, and any comma becomes a dot. Under a culture
    ''' with comma decimals, "12,50" parses to 12.5, prints as "12,5" and is returned as "12.5".
    ''' </summary>
    Function ValorSQL(ByVal VIValor As Object) As String
        Dim VIValorRetorno As String = "0"
        Try
            VIValorRetorno = VIValor
            VIValorRetorno = ValorCadena(VIValorRetorno)
            VIValorRetorno = Replace(VIValorRetorno, ",", ".")
        Catch ex As Exception

        End Try
        Return VIValorRetorno
    End Function
    ''' <summary>
    ''' Converts any value to Double through the language's implicit conversion. Anything that
    ''' cannot be converted yields 0 instead of an error. Main uses it on the NOCOPIAR value, and
    ''' ValorSQL uses it on numeric text.
    ''' </summary>
    Function ValorCadena(ByVal VIValor As Object) As Double
        Dim VIValorRetorno As Double = 0

        Try
            VIValorRetorno = VIValor
        Catch ex As Exception

        End Try

        Return VIValorRetorno
    End Function


    ''' <summary>
    ''' Reorders a DD/MM/YY input into the order found by FormatoFechaBaseDatos and wraps it in
    ''' single quotes. Parts are cut by position: day by Left 2, month by Mid 4,2 and year by Right
    ''' 2. For "05/03/23", order 3 gives "'23/05/03'" and order 0 keeps "'05/03/23'". An index
    ''' outside 0-5 yields "''".
    ''' </summary>
    Function FFecha(ByVal VIFecha As String) As String
        VIFecha = Trim(VIFecha)


        Dim VIFechaRet As String = ""

        Select Case VGTipoFormatoFechaBaseDatos
            Case 0
                VIFechaRet = VIFecha
            Case 1
                VIFechaRet = VIFechaRet & Left(VIFecha, 2)
                VIFechaRet = VIFechaRet & "/"
                VIFechaRet = VIFechaRet & Right(VIFecha, 2)
                VIFechaRet = VIFechaRet & "/"
                VIFechaRet = VIFechaRet & Mid(VIFecha, 4, 2)
            Case 2
                VIFechaRet = VIFechaRet & Mid(VIFecha, 4, 2)
                VIFechaRet = VIFechaRet & "/"
                VIFechaRet = VIFechaRet & Left(VIFecha, 2)
                VIFechaRet = VIFechaRet & "/"
                VIFechaRet = VIFechaRet & Right(VIFecha, 2)
            Case 3
                VIFechaRet = VIFechaRet & Right(VIFecha, 2)
                VIFechaRet = VIFechaRet & "/"
                VIFechaRet = VIFechaRet & Left(VIFecha, 2)
                VIFechaRet = VIFechaRet & "/"
                VIFechaRet = VIFechaRet & Mid(VIFecha, 4, 2)
            Case 4
                VIFechaRet = VIFechaRet & Mid(VIFecha, 4, 2)
                VIFechaRet = VIFechaRet & "/"
                VIFechaRet = VIFechaRet & Right(VIFecha, 2)
                VIFechaRet = VIFechaRet & "/"
                VIFechaRet = VIFechaRet & Left(VIFecha, 2)
            Case 5
                VIFechaRet = VIFechaRet & Right(VIFecha, 2)
                VIFechaRet = VIFechaRet & "/"
                VIFechaRet = VIFechaRet & Mid(VIFecha, 4, 2)
                VIFechaRet = VIFechaRet & "/"
                VIFechaRet = VIFechaRet & Left(VIFecha, 2)
        End Select
        Return "'" & VIFechaRet & "'"

    End Function


    ''' <summary>
    ''' Finds which part order the SDF accepts for date text. It converts day 31, month 01 and year
    ''' 40 written in six orders and reads each result back. It returns the index of the first order
    ''' whose result prints as 31/01/40. The indices match the cases of FFecha.
    ''' </summary>
    Function FormatoFechaBaseDatos() As Integer

        'Esta funcion encuntra el formato de la fecha de la base de datos y
        'devuelve un entero que indica cual es.
        ' An earlier error, such as a failed copy from the device, stays at the head of the log.
        If VCError > "" Then VCError = VCError & ". "
        Dim VIFechaCorrecta As Boolean = False
        Dim VIFecha As String = ""
        Dim VIComando As System.Data.SqlServerCe.SqlCeCommand
        Dim VISentenciaSQL As String
        Dim VIDataReader As System.Data.SqlServerCe.SqlCeDataReader
        Dim VI As Integer = 0
        Do
            ' For index 2 the query is "Select convert(datetime,'01/31/40') ". If it reads back as
            ' 31/01/40, the loop stops at 2.
            VISentenciaSQL = "Select convert(datetime,"
            Select Case VI
                Case 0 'DD/MM/AA
                    VISentenciaSQL = VISentenciaSQL & "'31/01/40'"
                    'Ahora habria que saber si es datetime u otro tipo de dato
                Case 1 'DD/AA/MM
                    VISentenciaSQL = VISentenciaSQL & "'31/40/01'"
                Case 2 'MM/DD/AA
                    VISentenciaSQL = VISentenciaSQL & "'01/31/40'"
                Case 3 'AA/DD/MM
                    VISentenciaSQL = VISentenciaSQL & "'40/31/01'"
                Case 4 'MM/AA/DD
                    VISentenciaSQL = VISentenciaSQL & "'01/40/31'"
                Case 5 'AA/MM/DD
                    VISentenciaSQL = VISentenciaSQL & "'40/01/31'"
            End Select
            VISentenciaSQL = VISentenciaSQL & ") "
            Try
                VIComando = New System.Data.SqlServerCe.SqlCeCommand(VISentenciaSQL, VCConexionPDA)
                VIDataReader = VIComando.ExecuteReader()
                If VIDataReader.Read Then
                    VIFecha = VIDataReader.GetDateTime(0).ToString("dd/MM/yy", Globalization.CultureInfo.InvariantCulture)
                End If
                VIDataReader.Close()
                ' The read-back is printed dd/MM/yy whatever the desktop culture. Where no order
                ' matches, the result falls back to 0.
                If VIFecha = "31/01/40" Then
                    VIFechaCorrecta = True
                    Exit Do
                Else 'buscar con otro formato
                    ' A mismatch is logged as the index, ".-" and the date read back. A conversion
                    ' that throws is skipped without a log entry, and the next order is tried.
                    VCError = VCError & VI & ".-" & VIFecha & ". "
                End If
            Catch ex As Exception

            End Try
            VI = VI + 1
        Loop Until VI > 5
        If VIFechaCorrecta = False Then
            VCError = VCError + "No encontrado un formato de fecha valido"
            VI = 0
        End If
        Return VI
    End Function

    ''' <summary>
    ''' Draws a spinner on the console: the counter cycles from 11 to 14 and writes -, \, | and / in
    ''' turn. Each symbol after the first follows a backspace that erases the previous one. After a
    ''' reset to 0, the first call writes "-" with no backspace, so the dot printed before it stays.
    ''' The call after "/" sees 15 and wraps back to "-".
    ''' </summary>
    Sub Contador()
        Dim VIRetorno As String = ""
        If VCContador = 0 Then
            VCContador = 11
        Else
            If VCContador >= 15 Then
                VCContador = 11
                VIRetorno = Chr(8)
            Else
                VIRetorno = Chr(8)
            End If
        End If
        Select Case VCContador
            Case 11
                VIRetorno = VIRetorno & "-"
            Case 12
                VIRetorno = VIRetorno & "\"
            Case 13
                VIRetorno = VIRetorno & "|"
            Case 14
                VIRetorno = VIRetorno & "/"
        End Select
        VCContador = VCContador + 1
        Console.Write(VIRetorno)
    End Sub

End Module
