' Builds a Jet router database and fills it from a semicolon-separated text file.
' New_GeoRouter_Datenbank creates the empty .mdb with eleven tables. GeoRouterImp_Neu opens that
' file, empties ten of the tables and opens six shared recordsets. It then reads the import file
' line by line, stores each line's semicolon positions in SemiIndex, and passes the line to the
' Schreibe_in_* writer chosen by its first field. Each writer reads its fields through SemiIndex,
' adds one row and reports the outcome in schreiben_ok_flag, which the loop counts into
' fehler_zeilen. After the loop the import either deletes the database file or compacts it through
' Routerdatei_Entrümpeln; the remaining routines check that the database opens, and read and use a
' folder for copying the log file.
Imports ADODB
Imports ADOX
Imports System.IO

Module Module2

    ''' <summary>
    ''' Result of the most recent writer call. Every Schreibe_in_* routine sets it to 0 on entry and
    ''' to 1 only after its Update has gone through. GeoRouterImp_Neu reads it right after each call
    ''' to decide whether to add the line to fehler_zeilen. Because it is shared, it has to be read
    ''' before the next writer runs.
    ''' </summary>
    Private schreiben_ok_flag As Integer
    ''' <summary>
    ''' Set to 1 when the import meets a line that equals #END after trimming and upper-casing.
    ''' GeoRouterImp_Neu resets it at the start and uses it in the acceptance test after the loop.
    ''' Lines after the marker are still read and written.
    ''' </summary>
    Private einlesen_vollständig As Integer
    ''' <summary>
    ''' Counts every line the read loop passes through: comments, blank lines, unknown record types
    ''' and failed writes included. This is because every path through the loop body ends at
    ''' Schleifenende. Together with einlesen_vollständig it decides whether a file without end
    ''' marker is still accepted.
    ''' </summary>
    Private einlese_zeilen As Int64
    ''' <summary>
    ''' Counts lines whose writer left schreiben_ok_flag at 0. More than 100 rejects the import even
    ''' when the #End marker was seen; for example 101 failed lines out of 200000 still lead to the
    ''' database file being deleted.
    ''' </summary>
    Private fehler_zeilen As Int64
    ''' <summary>
    ''' Counts socodes and soascodes values in CUSTOMERR3OSORT lines that are longer than 255
    ''' characters, the size a Jet text column can hold. A line where both fields are that long adds
    ''' 2. It is reset at the start of every import.
    ''' </summary>
    Private memo_zeilen As Int64

    ''' <summary>
    ''' These recordsets are shared by the writers. GeoRouterImp_Neu opens them once per import and
    ''' closes them after the read loop, so each line only appends a row. A writer whose line fails
    ''' drops its new row, so that the next AddNew does not try to write it again.
    ''' </summary>
    Private tbl_router_country As New ADODB.Recordset
    Private tbl_router_postcode As New ADODB.Recordset
    Private tbl_router_socode As New ADODB.Recordset
    Private tbl_router_depots As New ADODB.Recordset
    Private tbl_router_Customerr3osort As New ADODB.Recordset
    Private tbl_router_Customerroute As New ADODB.Recordset
    ''' <summary>
    ''' Unlike the six recordsets above it, this one is neither opened nor closed by
    ''' GeoRouterImp_Neu. Its only user here is Schreibe_in_Customerroute_Tabelle_de, so it has to
    ''' be open for adding rows before that writer is called.
    ''' </summary>
    Private tbl_router_Customerroute_de As New ADODB.Recordset


    ''' <summary>
    ''' Creates a new Jet 4.0 database file at GeoRouter_Datenbankname and defines the schema the
    ''' import writers depend on. The writers address columns by position (Fields(0), Fields(1),
    ''' ...). The order of the Columns.Append calls inside each table is therefore part of the
    ''' contract: inserting or moving a column shifts every later field of that table. Returns 1
    ''' once all eleven tables are appended. Any exception returns 0 after the error has been shown
    ''' and logged, and the Finally block closes the connection on both paths.
    ''' </summary>
    Public Function New_GeoRouter_Datenbank() As Integer

        ' Separate ADO connection that becomes the catalog's ActiveConnection after Create. It is
        ' the handle the Finally block checks and closes, so it must stay declared outside the
        ' Try.
        Dim cnADOX As ADODB.Connection : cnADOX = New ADODB.Connection
        Dim Connection_String As String

        ' Get access to the parent Catalog object.
        Dim cat As New ADOX.Catalog
        Dim tblADOX As ADOX.Table
        Dim colADOX As ADOX.Column
        Dim idxADOX As ADOX.Index
        Dim MsgStr As String

        Try
            New_GeoRouter_Datenbank = 0

            SetHourGlass(GALSABEX_WebForm)

            ' The same Jet 4.0 connection string is built in GeoRouterImp_Neu,
            ' Check_Georouter_Datenbank_schon_vorhanden and Routerdatei_Entrümpeln. That way all
            ' of them work on the one file named by GeoRouter_Datenbankname.
            Connection_String = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
               "Data Source=" & GeoRouter_Datenbankname

            ' Create a new database.
            cat.Create(Connection_String)

            ' Catalog.Create has already made the file by this point. If Create fails, cnADOX is
            ' never opened and the Catch returns 0 with nothing to close.
            cnADOX.ConnectionString = Connection_String
            cnADOX.Open()
            cat.ActiveConnection = cnADOX

            '----------------------------------------------------------------------------------------------
            'Jetzt Tabellen anlegen

            '----------------------------------------------------------------------------------------------
            'VERSIONSTABELLE
            MsgStr = "Erstelle neue Georouter-Datenbank"
            ' Every status message in this module follows one pattern. The label text is set,
            ' Refresh paints it, the thread sleeps two seconds so it can be read, the label is
            ' cleared and the text goes to protokoll_writer. On success this routine blocks the UI
            ' thread for at least six seconds, three messages at two seconds each.
            Dim iy As Integer : For iy = 1 To 10000
                GALSABEX_WebForm.Progress_Label.Text = MsgStr
            Next
            GALSABEX_WebForm.Progress_Label.Refresh()
            System.Threading.Thread.Sleep(2000)
            GALSABEX_WebForm.Progress_Label.Text = ""
            protokoll_writer.WriteLine(MsgStr)


            ' The second message is the database path itself, written to the protocol followed by
            ' a blank line, so the log shows which file was created.
            MsgStr = GeoRouter_Datenbankname
            Dim iz As Integer : For iz = 1 To 10000
                GALSABEX_WebForm.Progress_Label.Text = MsgStr
            Next
            GALSABEX_WebForm.Progress_Label.Refresh()
            System.Threading.Thread.Sleep(2000)
            GALSABEX_WebForm.Progress_Label.Text = ""
            protokoll_writer.WriteLine(MsgStr)
            protokoll_writer.WriteLine(" ")

            ' version_table: four nullable columns. Schreibe_in_Version_Tabelle fills Fields(0) to
            ' Fields(3) from file fields 1 to 4 in this order.
            tblADOX = New ADOX.Table
            tblADOX.Name = "version_table"

            With tblADOX
                .ParentCatalog = cat

                ' Columns.Append only takes name, type and size, so each column is fetched back
                ' from the Columns collection to set its Nullable property. colADOX is set to
                ' Nothing before it is reused for the next column.
                .Columns.Append("versionnumber", ADOX.DataTypeEnum.adWChar, 8)
                colADOX = .Columns("versionnumber")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                ' validfrom and validto are Double columns, but the version writer passes every
                ' value through CLng first, so only whole numbers arrive in them.
                .Columns.Append("validfrom", ADOX.DataTypeEnum.adDouble)
                colADOX = .Columns("validfrom")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("validto", ADOX.DataTypeEnum.adDouble)
                colADOX = .Columns("validto")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                ' barcodeid holds one character. The version writer cuts a longer field down to
                ' its first character through DefinedSize.
                .Columns.Append("barcodeid", ADOX.DataTypeEnum.adVarWChar, 1)
                colADOX = .Columns("barcodeid")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                'Indizes anlegen
                idxADOX = New ADOX.Index
                ' Version_Index takes the type and defined size of versionnumber from the column
                ' just created, so the two cannot disagree. IndexNulls allows rows with a Null
                ' key, which the writers produce when a field holds only spaces. No Unique or
                ' PrimaryKey property is set on any index in this routine.
                idxADOX.Name = "Version_Index"
                ' The index is on Field
                idxADOX.Columns.Append("versionnumber", tblADOX.Columns("versionnumber").Type, tblADOX.Columns("versionnumber").DefinedSize)
                idxADOX.IndexNulls = AllowNullsEnum.adIndexNullsAllow
                .Indexes.Append(idxADOX)
                idxADOX = Nothing

            End With

            ' Appending to cat.Tables is what writes the definition into the file. Columns and
            ' indexes are built on the detached Table object first, and ParentCatalog is set at
            ' the top of each With block so the column Properties can be reached before the
            ' append.
            cat.Tables.Append(tblADOX)
            tblADOX = Nothing

            '----------------------------------------------------------------------------------------------
            'COUNTRYTABELLE

            tblADOX = New ADOX.Table
            ' country_table: eleven columns in the order Schreibe_in_Country_Tabelle fills them,
            ' with file field n going to column n-1.
            tblADOX.Name = "country_table"

            With tblADOX
                .ParentCatalog = cat

                .Columns.Append("countrycode", ADOX.DataTypeEnum.adWChar, 2)
                colADOX = .Columns("countrycode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("isonumcountrycode", ADOX.DataTypeEnum.adWChar, 3)
                colADOX = .Columns("isonumcountrycode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("isoalpha3Countrycode", ADOX.DataTypeEnum.adWChar, 3)
                colADOX = .Columns("isoalpha3Countrycode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                ' destinationlanguages and postcodepattern allow 128 characters each; longer
                ' values are cut to that length by the country writer.
                .Columns.Append("destinationlanguages", ADOX.DataTypeEnum.adWChar, 128)
                colADOX = .Columns("destinationlanguages")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                ' flagpostcodeno and flagneedstate are integer columns. The country writer assigns
                ' them only when IsNumeric accepts the field.
                .Columns.Append("flagpostcodeno", ADOX.DataTypeEnum.adInteger)
                colADOX = .Columns("flagpostcodeno")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("postcodepattern", ADOX.DataTypeEnum.adWChar, 128)
                colADOX = .Columns("postcodepattern")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("flagneedstate", ADOX.DataTypeEnum.adInteger)
                colADOX = .Columns("flagneedstate")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("postcodevalidation", ADOX.DataTypeEnum.adWChar, 2)
                colADOX = .Columns("postcodevalidation")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("cityvalidation", ADOX.DataTypeEnum.adWChar, 2)
                colADOX = .Columns("cityvalidation")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("freetradearea", ADOX.DataTypeEnum.adWChar, 2)
                colADOX = .Columns("freetradearea")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("dummycountrycode", ADOX.DataTypeEnum.adWChar, 1)
                colADOX = .Columns("dummycountrycode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                'Indizes anlegen
                idxADOX = New ADOX.Index
                ' country_table gets two indexes, one on countrycode and one on isonumcountrycode,
                ' and both allow Null keys.
                idxADOX.Name = "IsoAlpha2Country_Index"
                ' The index is on Field
                idxADOX.Columns.Append("countrycode", tblADOX.Columns("countrycode").Type, tblADOX.Columns("countrycode").DefinedSize)
                idxADOX.IndexNulls = AllowNullsEnum.adIndexNullsAllow
                .Indexes.Append(idxADOX)
                idxADOX = Nothing

                idxADOX = New ADOX.Index
                idxADOX.Name = "IsoNumCountrycode_Index"
                ' The index is on Field
                idxADOX.Columns.Append("isonumcountrycode", tblADOX.Columns("isonumcountrycode").Type, tblADOX.Columns("isonumcountrycode").DefinedSize)
                idxADOX.IndexNulls = AllowNullsEnum.adIndexNullsAllow
                .Indexes.Append(idxADOX)
                idxADOX = Nothing

            End With

            cat.Tables.Append(tblADOX)
            tblADOX = Nothing

            '----------------------------------------------------------------------------------------------
            'POSTCODETABELLE
            tblADOX = New ADOX.Table
            ' postcode_table: four text columns and no index. Schreibe_in_Postcode_Tabelle fills
            ' them from file fields 1 to 4.
            tblADOX.Name = "postcode_table"

            With tblADOX
                .ParentCatalog = cat

                .Columns.Append("countrycode", ADOX.DataTypeEnum.adWChar, 2)
                colADOX = .Columns("countrycode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                ' Postcodes are text, so leading zeros as in "01000" are kept, and any ordering on
                ' these columns is a text ordering.
                .Columns.Append("beginpostcode", ADOX.DataTypeEnum.adWChar, 9)
                colADOX = .Columns("beginpostcode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("endpostcode", ADOX.DataTypeEnum.adWChar, 9)
                colADOX = .Columns("endpostcode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("postcodetype", ADOX.DataTypeEnum.adWChar, 1)
                colADOX = .Columns("postcodetype")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing


            End With

            cat.Tables.Append(tblADOX)
            tblADOX = Nothing

            '----------------------------------------------------------------------------------------------
            'SOCODETABELLE
            tblADOX = New ADOX.Table
            ' socode_table: five text columns, filled positionally by Schreibe_in_Socode_Tabelle
            ' from file fields 1 to 5.
            tblADOX.Name = "socode_table"

            With tblADOX
                .ParentCatalog = cat

                .Columns.Append("socode", ADOX.DataTypeEnum.adWChar, 3)
                colADOX = .Columns("socode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("servicetext", ADOX.DataTypeEnum.adWChar, 18)
                colADOX = .Columns("servicetext")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("servicemark", ADOX.DataTypeEnum.adWChar, 1)
                colADOX = .Columns("servicemark")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing


                .Columns.Append("soelementcodes", ADOX.DataTypeEnum.adWChar, 128)
                colADOX = .Columns("soelementcodes")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("ascodeneeded", ADOX.DataTypeEnum.adWChar, 1)
                colADOX = .Columns("ascodeneeded")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

            End With

            cat.Tables.Append(tblADOX)
            tblADOX = Nothing

            '----------------------------------------------------------------------------------------------
            'ASCODETABELLE
            tblADOX = New ADOX.Table
            ' ascode_table: three text columns. Their defined sizes of 6, 18 and 128 are the
            ' lengths Schreibe_in_Ascode_Tabelle cuts values to.
            tblADOX.Name = "ascode_table"

            With tblADOX
                .ParentCatalog = cat

                .Columns.Append("ascode", ADOX.DataTypeEnum.adWChar, 6)
                colADOX = .Columns("ascode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("servicetext", ADOX.DataTypeEnum.adWChar, 18)
                colADOX = .Columns("servicetext")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing



                .Columns.Append("elementcodes", ADOX.DataTypeEnum.adWChar, 128)
                colADOX = .Columns("elementcodes")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing


            End With

            cat.Tables.Append(tblADOX)
            tblADOX = Nothing


            '----------------------------------------------------------------------------------------------
            'CUSTOMERROUTETABELLE
            tblADOX = New ADOX.Table
            ' customerroute_table: twelve columns. socodes and soascodes are adLongVarWChar, Jet
            ' memo columns with no defined size, which is why the customer route writers store
            ' those two fields without cutting them. priority is an integer column.
            tblADOX.Name = "customerroute_table"

            With tblADOX
                .ParentCatalog = cat

                .Columns.Append("bucode", ADOX.DataTypeEnum.adWChar, 3)
                colADOX = .Columns("bucode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("destinationcountrycode", ADOX.DataTypeEnum.adWChar, 2)
                colADOX = .Columns("destinationcountrycode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("tradestatus", ADOX.DataTypeEnum.adWChar, 1)
                colADOX = .Columns("tradestatus")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("beginpostcode", ADOX.DataTypeEnum.adWChar, 9)
                colADOX = .Columns("beginpostcode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("endpostcode", ADOX.DataTypeEnum.adWChar, 9)
                colADOX = .Columns("endpostcode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("socodes", ADOX.DataTypeEnum.adLongVarWChar)
                colADOX = .Columns("socodes")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("soascodes", ADOX.DataTypeEnum.adLongVarWChar)
                colADOX = .Columns("soascodes")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("priority", ADOX.DataTypeEnum.adInteger)
                colADOX = .Columns("priority")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("ddepots", ADOX.DataTypeEnum.adWChar, 7)
                colADOX = .Columns("ddepots")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("ssort", ADOX.DataTypeEnum.adWChar, 5)
                colADOX = .Columns("ssort")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("partnercode", ADOX.DataTypeEnum.adWChar, 3)
                colADOX = .Columns("partnercode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("dsort", ADOX.DataTypeEnum.adWChar, 5)
                colADOX = .Columns("dsort")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

            End With

            cat.Tables.Append(tblADOX)
            tblADOX = Nothing

            '----------------------------------------------------------------------------------------------
            'DEPOTTABELLE
            tblADOX = New ADOX.Table
            ' depots_table: 25 columns. Schreibe_in_Depots_Tabelle maps file field n to column n-1
            ' but reads only fields 1 to 4 and 21 to 25, so the columns from companyname through
            ' web receive no value from it.
            tblADOX.Name = "depots_table"

            With tblADOX
                .ParentCatalog = cat

                ' geopostdepotnumber is seven characters wide, the same width as ddepots in
                ' customerroute_table and ddepot in customerr3osort_table.
                .Columns.Append("geopostdepotnumber", ADOX.DataTypeEnum.adWChar, 7)
                colADOX = .Columns("geopostdepotnumber")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("depotstr", ADOX.DataTypeEnum.adWChar, 4)
                colADOX = .Columns("depotstr")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("iatalikecode", ADOX.DataTypeEnum.adWChar, 3)
                colADOX = .Columns("iatalikecode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("groupid", ADOX.DataTypeEnum.adWChar, 64)
                colADOX = .Columns("groupid")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("companyname", ADOX.DataTypeEnum.adWChar, 35)
                colADOX = .Columns("companyname")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("companyname2", ADOX.DataTypeEnum.adWChar, 35)
                colADOX = .Columns("companyname2")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("street", ADOX.DataTypeEnum.adWChar, 35)
                colADOX = .Columns("street")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("propnum", ADOX.DataTypeEnum.adWChar, 8)
                colADOX = .Columns("propnum")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("address2", ADOX.DataTypeEnum.adWChar, 35)
                colADOX = .Columns("address2")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("address3", ADOX.DataTypeEnum.adWChar, 35)
                colADOX = .Columns("address3")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("floor", ADOX.DataTypeEnum.adWChar, 35)
                colADOX = .Columns("floor")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("building", ADOX.DataTypeEnum.adWChar, 35)
                colADOX = .Columns("building")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("countrycode", ADOX.DataTypeEnum.adWChar, 2)
                colADOX = .Columns("countrycode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("state", ADOX.DataTypeEnum.adWChar, 2)
                colADOX = .Columns("state")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("postcode", ADOX.DataTypeEnum.adWChar, 9)
                colADOX = .Columns("postcode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("cityname", ADOX.DataTypeEnum.adWChar, 60)
                colADOX = .Columns("cityname")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("phone", ADOX.DataTypeEnum.adWChar, 30)
                colADOX = .Columns("phone")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("fax", ADOX.DataTypeEnum.adWChar, 30)
                colADOX = .Columns("fax")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("mail", ADOX.DataTypeEnum.adWChar, 50)
                colADOX = .Columns("mail")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("web", ADOX.DataTypeEnum.adWChar, 35)
                colADOX = .Columns("web")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("bucode", ADOX.DataTypeEnum.adWChar, 3)
                colADOX = .Columns("bucode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                ' GPS coordinates are kept as text of up to 16 characters, not as numbers, and the
                ' depots writer applies no numeric check to them.
                .Columns.Append("sgpslat", ADOX.DataTypeEnum.adWChar, 16)
                colADOX = .Columns("sgpslat")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("sgpslon", ADOX.DataTypeEnum.adWChar, 16)
                colADOX = .Columns("sgpslon")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("dummydepot", ADOX.DataTypeEnum.adWChar, 1)
                colADOX = .Columns("dummydepot")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing


                .Columns.Append("addresspostcode", ADOX.DataTypeEnum.adWChar, 9)
                colADOX = .Columns("addresspostcode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing


                'Indizes anlegen
                idxADOX = New ADOX.Index
                ' Depotnummer_Index is on depotstr, the four-character column, not on the
                ' seven-character geopostdepotnumber.
                idxADOX.Name = "Depotnummer_Index"
                ' The index is on Field
                idxADOX.Columns.Append("depotstr", tblADOX.Columns("depotstr").Type, tblADOX.Columns("depotstr").DefinedSize)
                idxADOX.IndexNulls = AllowNullsEnum.adIndexNullsAllow
                .Indexes.Append(idxADOX)
                idxADOX = Nothing

            End With

            cat.Tables.Append(tblADOX)
            tblADOX = Nothing


            '----------------------------------------------------------------------------------------------
            'BUSINESSUNITTABELLE
            tblADOX = New ADOX.Table
            ' businessunit_table: nine text columns, all filled in order by
            ' Schreibe_in_Businessunit_Tabelle from file fields 1 to 9.
            tblADOX.Name = "businessunit_table"

            With tblADOX
                .ParentCatalog = cat

                .Columns.Append("bualphastr", ADOX.DataTypeEnum.adWChar, 3)
                colADOX = .Columns("bualphastr")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("bucode", ADOX.DataTypeEnum.adWChar, 3)
                colADOX = .Columns("bucode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("buname", ADOX.DataTypeEnum.adWChar, 35)
                colADOX = .Columns("buname")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("budefaultcountry", ADOX.DataTypeEnum.adWChar, 2)
                colADOX = .Columns("budefaultcountry")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("typeofbu", ADOX.DataTypeEnum.adWChar, 6)
                colADOX = .Columns("typeofbu")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("bufinancialgroup", ADOX.DataTypeEnum.adWChar, 35)
                colADOX = .Columns("bufinancialgroup")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("bugeographgroup", ADOX.DataTypeEnum.adWChar, 35)
                colADOX = .Columns("bugeographgroup")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("butechnicalgroup", ADOX.DataTypeEnum.adWChar, 35)
                colADOX = .Columns("butechnicalgroup")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("dpdcontact", ADOX.DataTypeEnum.adWChar, 3)
                colADOX = .Columns("dpdcontact")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

            End With

            cat.Tables.Append(tblADOX)
            tblADOX = Nothing


            '----------------------------------------------------------------------------------------------
            'NETWORKTABELLE
            tblADOX = New ADOX.Table
            ' network_table: four text columns for Schreibe_in_Network_Tabelle.
            tblADOX.Name = "network_table"

            With tblADOX
                .ParentCatalog = cat

                .Columns.Append("networkcode", ADOX.DataTypeEnum.adWChar, 3)
                colADOX = .Columns("networkcode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("bucode", ADOX.DataTypeEnum.adWChar, 3)
                colADOX = .Columns("bucode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("countrycode", ADOX.DataTypeEnum.adWChar, 2)
                colADOX = .Columns("countrycode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("networkname", ADOX.DataTypeEnum.adWChar, 64)
                colADOX = .Columns("networkname")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing


            End With

            cat.Tables.Append(tblADOX)
            tblADOX = Nothing


            '----------------------------------------------------------------------------------------------
            'CUSTOMERR3OSORTTABELLE
            tblADOX = New ADOX.Table
            ' customerr3osort_table: nine columns. routingplaces, socodes and soascodes are memo
            ' columns that the writer stores uncut, priority is an integer and osort holds up to
            ' five characters.
            tblADOX.Name = "customerr3osort_table"

            With tblADOX
                .ParentCatalog = cat

                .Columns.Append("routingplaces", ADOX.DataTypeEnum.adLongVarWChar)
                colADOX = .Columns("routingplaces")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("destinationcountrycode", ADOX.DataTypeEnum.adWChar, 2)
                colADOX = .Columns("destinationcountrycode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("ddepot", ADOX.DataTypeEnum.adWChar, 7)
                colADOX = .Columns("ddepot")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("beginpostcode", ADOX.DataTypeEnum.adWChar, 9)
                colADOX = .Columns("beginpostcode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("endpostcode", ADOX.DataTypeEnum.adWChar, 9)
                colADOX = .Columns("endpostcode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("socodes", ADOX.DataTypeEnum.adLongVarWChar)
                colADOX = .Columns("socodes")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("soascodes", ADOX.DataTypeEnum.adLongVarWChar)
                colADOX = .Columns("soascodes")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("priority", ADOX.DataTypeEnum.adInteger)
                colADOX = .Columns("priority")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("osort", ADOX.DataTypeEnum.adWChar, 5)
                colADOX = .Columns("osort")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

            End With

            cat.Tables.Append(tblADOX)
            tblADOX = Nothing

            '----------------------------------------------------------------------------------------------
            'SOSERVICEINFOTABELLE
            tblADOX = New ADOX.Table
            ' soserviceinfo_table: socode and sofieldinfo come from the data line. country comes
            ' from the part of the record type after its dot, which GeoRouterImp_Neu splits off
            ' before calling the writer.
            tblADOX.Name = "soserviceinfo_table"

            With tblADOX
                .ParentCatalog = cat

                .Columns.Append("socode", ADOX.DataTypeEnum.adWChar, 3)
                colADOX = .Columns("socode")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("sofieldinfo", ADOX.DataTypeEnum.adWChar, 32)
                colADOX = .Columns("sofieldinfo")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                .Columns.Append("country", ADOX.DataTypeEnum.adWChar, 2)
                colADOX = .Columns("country")
                colADOX.Properties("Nullable").Value = True
                colADOX = Nothing

                'Indizes anlegen
                idxADOX = New ADOX.Index
                idxADOX.Name = "Servicecode_Index"
                ' The index is on Field
                idxADOX.Columns.Append("socode", tblADOX.Columns("socode").Type, tblADOX.Columns("socode").DefinedSize)
                idxADOX.IndexNulls = AllowNullsEnum.adIndexNullsAllow
                .Indexes.Append(idxADOX)
                idxADOX = Nothing

            End With

            cat.Tables.Append(tblADOX)
            tblADOX = Nothing

            ' Releasing the catalog leaves cnADOX as the only open handle on the new file, and the
            ' Finally block closes it.
            cat = Nothing

            MsgStr = "Neue Georouter-Datenbank erstellt"

            Dim ix As Integer : For ix = 1 To 10000
                GALSABEX_WebForm.Progress_Label.Text = MsgStr
            Next
            GALSABEX_WebForm.Progress_Label.Refresh()
            System.Threading.Thread.Sleep(2000)
            GALSABEX_WebForm.Progress_Label.Text = ""
            protokoll_writer.WriteLine(MsgStr)
            protokoll_writer.WriteLine(" ")

            '----------------------------------------------------------------------------------------------
            New_GeoRouter_Datenbank = 1
            ' The result becomes 1 only after the eleventh table has been appended, so a caller
            ' that sees 1 can rely on the full schema being present.
            ResetMouse(GALSABEX_WebForm)

        Catch ex As Exception
            ' Any failure lands here with result 0: creating the file, opening the connection or
            ' defining a table. Tables appended before the failure stay in the file. The error
            ' path shows four messages of two seconds each, in this order: the generic text, the
            ' database path, the exception text and the routine name.
            New_GeoRouter_Datenbank = 0
            ResetMouse(GALSABEX_WebForm)
            MsgStr = "Fehler beim Erstellen der neuen Georouter-Datenbank"
            Dim iy As Integer : For iy = 1 To 10000
                GALSABEX_WebForm.Progress_Label.Text = MsgStr
            Next
            GALSABEX_WebForm.Progress_Label.Refresh()
            System.Threading.Thread.Sleep(2000)
            GALSABEX_WebForm.Progress_Label.Text = ""
            protokoll_writer.WriteLine(MsgStr)
            Dim iz As Integer : For iz = 1 To 10000
                GALSABEX_WebForm.Progress_Label.Text = GeoRouter_Datenbankname
            Next
            GALSABEX_WebForm.Progress_Label.Refresh()
            System.Threading.Thread.Sleep(2000)
            GALSABEX_WebForm.Progress_Label.Text = ""
            protokoll_writer.WriteLine(GeoRouter_Datenbankname)

            Dim ix As Integer : For ix = 1 To 10000
                GALSABEX_WebForm.Progress_Label.Text = ex.Message
            Next
            GALSABEX_WebForm.Progress_Label.Refresh()
            System.Threading.Thread.Sleep(2000)
            GALSABEX_WebForm.Progress_Label.Text = ""
            protokoll_writer.WriteLine(ex.Message)

            MsgStr = "Funktion New_GeoRouter_Datenbank"
            Dim iw As Integer : For iw = 1 To 10000
                GALSABEX_WebForm.Progress_Label.Text = MsgStr
            Next
            GALSABEX_WebForm.Progress_Label.Refresh()
            System.Threading.Thread.Sleep(2000)
            GALSABEX_WebForm.Progress_Label.Text = ""
            protokoll_writer.WriteLine(MsgStr)
            protokoll_writer.WriteLine(" ")
        Finally
            ' On success and on error the connection is closed, so it keeps no hold on the database.
            If cnADOX.State = ObjectStateEnum.adStateOpen Then cnADOX.Close()
        End Try

    End Function

    ''' <summary>
    ''' Writes one ASCODE line into ascode_table: file fields 1 to 3 go to ascode, servicetext and
    ''' elementcodes. Unlike the writers on shared recordsets, it opens its own keyset recordset on
    ''' GeoRouterCurrentDB for this line and closes it after Update. SemiIndex must already hold the
    ''' semicolon positions of GesStr, as GeoRouterImp_Neu computes them right before the call.
    ''' </summary>
    Public Sub Schreibe_in_Ascode_Tabelle(ByVal GesStr As String)
        Dim rstADODB As ADODB.Recordset
        Dim j1 As Integer, ZeilenStr As String
        Dim ColStr As String
        Dim MsgStr As String


        ' The recordset object is created before On Error takes effect and before Open, so the
        ' error handler can always test its EditMode and State, even when Open itself failed.
        rstADODB = New Recordset

        On Error GoTo ErrorHandler

        schreiben_ok_flag = 0

        ' The table is opened by name on the shared connection, so GeoRouterCurrentDB has to be
        ' open. If it is not, Open raises and the line is counted as failed through the handler.
        rstADODB.Open("ascode_table", GeoRouterCurrentDB, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        ' AddNew comes before any field is parsed. A line that has only its record type, such as
        ' "ASCODE;", therefore still stores a row with all columns unassigned, and counts as
        ' written.
        rstADODB.AddNew()

        '----------------------------------------------------------------------------------------------------------------------
        'ascode
        j1 = 1
        ' A field is read only when the gap between its two semicolons is more than one. For
        ' "ASCODE;AB1;Text;;" SemiIndex holds 7, 11, 16, 17, 0, so field 1 is Mid(GesStr, 8, 3) =
        ' "AB1" and field 3, with a gap of 1, is skipped and its column left unassigned. Fields
        ' past the end fail the test as well, because the entry after the last semicolon is 0 and
        ' the rest are -1.
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            ' Values longer than the column are cut from the left to DefinedSize; a trimmed ascode
            ' "ABCDEFG" is stored as "ABCDEF" in the six-character column.
            If Len(ZeilenStr) > rstADODB.Fields(0).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(0).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            ' A field made only of spaces passes the gap test but trims to empty, and is stored as
            ' Null. A truly empty field (;;) never gets this far and leaves the column unassigned
            ' instead.
            If Len(ColStr) = 0 Then
                rstADODB.Fields(0).Value = DBNull.Value
            Else
                rstADODB.Fields(0).Value = ColStr
            End If
        End If

        'servicetext
        j1 = 2
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(1).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(1).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(1).Value = DBNull.Value
            Else
                rstADODB.Fields(1).Value = ColStr
            End If
        End If

        'elementcodes
        j1 = 3
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(2).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(2).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(2).Value = DBNull.Value
            Else
                rstADODB.Fields(2).Value = ColStr
            End If
        End If

        ' The flag is set to 1 only after both Update and Close. A failure in Close is counted as
        ' a failed line even though the row has already been stored at that point.
        rstADODB.Update()

        rstADODB.Close()

        schreiben_ok_flag = 1

Ende:
        Exit Sub

' The error path logs the function name and the raw input line, drops the new row and closes the
' recordset, then Resume Ende clears the error.
' The caller sees schreiben_ok_flag = 0 and counts the line as failed, and the import goes on with
' the next line.
ErrorHandler:
        'Fehlertabelle schreiben
        ShowError_Protokoll()
        MsgStr = "Funktion Schreibe_in_Ascode_Tabelle"
        Dim ix As Integer : For ix = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Progress_Label.Refresh()
        System.Threading.Thread.Sleep(2000)
        GALSABEX_WebForm.Progress_Label.Text = ""
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")
        protokoll_writer.WriteLine(GesStr)
        protokoll_writer.WriteLine(" ")
        If rstADODB.EditMode = EditModeEnum.adEditAdd Then rstADODB.CancelUpdate()
        If rstADODB.State = ObjectStateEnum.adStateOpen Then rstADODB.Close()
        Resume Ende

    End Sub

    ''' <summary>
    ''' Writes one SOCODE line through the shared tbl_router_socode, which GeoRouterImp_Neu opens
    ''' before the read loop and closes after it. Called outside that window, AddNew raises and the
    ''' line only counts as failed. Fields 1 to 5 go to socode, servicetext, servicemark,
    ''' soelementcodes and ascodeneeded. Each is trimmed, cut to its column size, and stored as Null
    ''' when it holds only spaces.
    ''' </summary>
    Public Sub Schreibe_in_Socode_Tabelle(ByVal GesStr As String)
        Dim j1 As Integer, ZeilenStr As String
        Dim ColStr As String
        Dim MsgStr As String

        On Error GoTo ErrorHandler

        schreiben_ok_flag = 0

        tbl_router_socode.AddNew()

        'socode
        j1 = 1
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_socode.Fields(0).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_socode.Fields(0).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_socode.Fields(0).Value = DBNull.Value
            Else
                tbl_router_socode.Fields(0).Value = ColStr
            End If
        End If

        'servicetext
        j1 = 2
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_socode.Fields(1).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_socode.Fields(1).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_socode.Fields(1).Value = DBNull.Value
            Else
                tbl_router_socode.Fields(1).Value = ColStr
            End If
        End If

        'servicemark
        j1 = 3
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_socode.Fields(2).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_socode.Fields(2).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_socode.Fields(2).Value = DBNull.Value
            Else
                tbl_router_socode.Fields(2).Value = ColStr
            End If
        End If

        'soelementcodes
        j1 = 4
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_socode.Fields(3).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_socode.Fields(3).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_socode.Fields(3).Value = DBNull.Value
            Else
                tbl_router_socode.Fields(3).Value = ColStr
            End If
        End If

        'ascodeneeded
        j1 = 5
        ' ascodeneeded is a one-character column, so " YES " trims to "YES" and is stored as "Y".
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_socode.Fields(4).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_socode.Fields(4).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_socode.Fields(4).Value = DBNull.Value
            Else
                tbl_router_socode.Fields(4).Value = ColStr
            End If
        End If

        ' There is no Close here: the recordset stays open for the following lines and is closed
        ' by GeoRouterImp_Neu after the loop, or by its error handler.
        tbl_router_socode.Update()

        schreiben_ok_flag = 1

Ende:
        Exit Sub

ErrorHandler:
        'Fehlertabelle schreiben
        ShowError_Protokoll()
        MsgStr = "Funktion Schreibe_in_Socode_Tabelle"
        Dim ix As Integer : For ix = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Progress_Label.Refresh()
        System.Threading.Thread.Sleep(2000)
        GALSABEX_WebForm.Progress_Label.Text = ""
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")
        protokoll_writer.WriteLine(GesStr)
        protokoll_writer.WriteLine(" ")
        ' Only the pending row is dropped here. The shared recordset stays open for the next line,
        ' while the writers with their own recordset also close it.
        If tbl_router_socode.EditMode = EditModeEnum.adEditAdd Then tbl_router_socode.CancelUpdate()
        Resume Ende
    End Sub

    ''' <summary>
    ''' Writes one CUSTOMERR3OSORT line through the shared tbl_router_Customerr3osort, with nine
    ''' fields going to the nine columns in order. routingplaces, socodes and soascodes go into memo
    ''' columns uncut, and socodes and soascodes longer than 255 characters are also counted in
    ''' memo_zeilen. priority is assigned only when IsNumeric accepts it; otherwise the column stays
    ''' unassigned and the line still counts as written.
    ''' </summary>
    Public Sub Schreibe_in_Customerr3osort_Tabelle(ByVal GesStr As String)
        Dim j1 As Integer, ZeilenStr As String
        Dim ColStr As String
        Dim MsgStr As String

        On Error GoTo ErrorHandler

        schreiben_ok_flag = 0

        tbl_router_Customerr3osort.AddNew()
        '----------------------------------------------------------------------------------------------------------------------
        'routingplaces
        j1 = 1
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))

            ' routingplaces skips the DefinedSize cut that the text fields get, because its memo
            ' column has no defined size to cut to.
            If Len(ZeilenStr) = 0 Then
                tbl_router_Customerr3osort.Fields(0).Value = DBNull.Value
            Else
                tbl_router_Customerr3osort.Fields(0).Value = ZeilenStr
            End If
        End If

        'destinationcountrycode
        j1 = 2
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerr3osort.Fields(1).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerr3osort.Fields(1).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerr3osort.Fields(1).Value = DBNull.Value
            Else
                tbl_router_Customerr3osort.Fields(1).Value = ColStr
            End If
        End If

        'ddepot
        j1 = 3
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerr3osort.Fields(2).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerr3osort.Fields(2).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerr3osort.Fields(2).Value = DBNull.Value
            Else
                tbl_router_Customerr3osort.Fields(2).Value = ColStr
            End If
        End If

        'beginpostcode
        j1 = 4
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerr3osort.Fields(3).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerr3osort.Fields(3).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerr3osort.Fields(3).Value = DBNull.Value
            Else
                tbl_router_Customerr3osort.Fields(3).Value = ColStr
            End If
        End If

        'endpostcode
        j1 = 5
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerr3osort.Fields(4).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerr3osort.Fields(4).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerr3osort.Fields(4).Value = DBNull.Value
            Else
                tbl_router_Customerr3osort.Fields(4).Value = ColStr
            End If
        End If

        'socodes
        j1 = 6
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            ' The count is taken before the value is stored, so a 300-character socodes value adds
            ' one to memo_zeilen even if the later Update fails.
            If Len(ZeilenStr) > 255 Then
                memo_zeilen = memo_zeilen + 1
            End If
            If Len(ZeilenStr) = 0 Then
                tbl_router_Customerr3osort.Fields(5).Value = DBNull.Value
            Else
                tbl_router_Customerr3osort.Fields(5).Value = ZeilenStr
            End If
        End If

        'soascodes
        j1 = 7
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > 255 Then
                memo_zeilen = memo_zeilen + 1
            End If
            If Len(ZeilenStr) = 0 Then
                tbl_router_Customerr3osort.Fields(6).Value = DBNull.Value
            Else
                tbl_router_Customerr3osort.Fields(6).Value = ZeilenStr
            End If
        End If

        'priority
        j1 = 8
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) = 0 Then
                tbl_router_Customerr3osort.Fields(7).Value = DBNull.Value
            Else
                ' A priority such as "x5" fails IsNumeric and is left out without failing the
                ' line. A numeric string such as "3" is assigned as the string itself, unlike the
                ' customer route writers, which pass it through CInt.
                If IsNumeric(ZeilenStr) Then
                    tbl_router_Customerr3osort.Fields(7).Value = ZeilenStr
                End If
            End If
        End If

        'osort
        j1 = 9
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerr3osort.Fields(8).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerr3osort.Fields(8).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerr3osort.Fields(8).Value = DBNull.Value
            Else
                tbl_router_Customerr3osort.Fields(8).Value = ColStr
            End If
        End If

        tbl_router_Customerr3osort.Update()

        schreiben_ok_flag = 1

Ende:
        Exit Sub

ErrorHandler:
        'Fehlertabelle schreiben
        ShowError_Protokoll()
        MsgStr = "Funktion Schreibe_in_Customerr3osort_Tabelle"
        Dim ix As Integer : For ix = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Progress_Label.Refresh()
        System.Threading.Thread.Sleep(2000)
        GALSABEX_WebForm.Progress_Label.Text = ""
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")
        protokoll_writer.WriteLine(GesStr)
        protokoll_writer.WriteLine(" ")
        If tbl_router_Customerr3osort.EditMode = EditModeEnum.adEditAdd Then tbl_router_Customerr3osort.CancelUpdate()
        Resume Ende

    End Sub

    ''' <summary>
    ''' Writes one DEPOTS line through the shared tbl_router_depots. File field n goes to column
    ''' n-1, but only fields 1 to 4 (geopostdepotnumber, depotstr, iatalikecode, groupid) and 21 to
    ''' 25 (bucode, sgpslat, sgpslon, dummydepot, addresspostcode) are read. A line needs all 25
    ''' fields for addresspostcode to be filled.
    ''' </summary>
    Public Sub Schreibe_in_Depots_Tabelle(ByVal GesStr As String)
        Dim j1 As Integer, ZeilenStr As String
        Dim ColStr As String
        Dim MsgStr As String

        On Error GoTo ErrorHandler

        schreiben_ok_flag = 0

        tbl_router_depots.AddNew()

        'geopostdepotnumber
        j1 = 1
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_depots.Fields(0).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_depots.Fields(0).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_depots.Fields(0).Value = DBNull.Value
            Else
                tbl_router_depots.Fields(0).Value = ColStr
            End If
        End If

        'depotstr
        j1 = 2
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_depots.Fields(1).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_depots.Fields(1).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_depots.Fields(1).Value = DBNull.Value
            Else
                tbl_router_depots.Fields(1).Value = ColStr
            End If
        End If

        'iatalikecode
        j1 = 3
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_depots.Fields(2).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_depots.Fields(2).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_depots.Fields(2).Value = DBNull.Value
            Else
                tbl_router_depots.Fields(2).Value = ColStr
            End If
        End If

        'groupid
        j1 = 4
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_depots.Fields(3).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_depots.Fields(3).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_depots.Fields(3).Value = DBNull.Value
            Else
                tbl_router_depots.Fields(3).Value = ColStr
            End If
        End If

        'bucode
        j1 = 21
        ' The jump from field 4 to field 21 depends on the depots_table column order: Fields(20)
        ' is bucode because New_GeoRouter_Datenbank appends twenty columns before it.
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_depots.Fields(20).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_depots.Fields(20).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_depots.Fields(20).Value = DBNull.Value
            Else
                tbl_router_depots.Fields(20).Value = ColStr
            End If
        End If

        'sgpslat
        j1 = 22
        ' The coordinate fields are handled like any text field: trimmed and cut to 16 characters,
        ' with no numeric check.
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_depots.Fields(21).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_depots.Fields(21).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_depots.Fields(21).Value = DBNull.Value
            Else
                tbl_router_depots.Fields(21).Value = ColStr
            End If
        End If

        'sgpslon
        j1 = 23
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_depots.Fields(22).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_depots.Fields(22).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_depots.Fields(22).Value = DBNull.Value
            Else
                tbl_router_depots.Fields(22).Value = ColStr
            End If
        End If

        'dummydepot
        j1 = 24
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_depots.Fields(23).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_depots.Fields(23).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_depots.Fields(23).Value = DBNull.Value
            Else
                tbl_router_depots.Fields(23).Value = ColStr
            End If
        End If

        'addresspostcode
        j1 = 25
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_depots.Fields(24).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_depots.Fields(24).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_depots.Fields(24).Value = DBNull.Value
            Else
                tbl_router_depots.Fields(24).Value = ColStr
            End If
        End If

        tbl_router_depots.Update()

        schreiben_ok_flag = 1

Ende:
        Exit Sub

ErrorHandler:
        'Fehlertabelle schreiben
        ShowError_Protokoll()
        MsgStr = "Funktion Schreibe_in_Depots_Tabelle"
        Dim ix As Integer : For ix = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Progress_Label.Refresh()
        System.Threading.Thread.Sleep(2000)
        GALSABEX_WebForm.Progress_Label.Text = ""
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")
        protokoll_writer.WriteLine(GesStr)
        protokoll_writer.WriteLine(" ")
        If tbl_router_depots.EditMode = EditModeEnum.adEditAdd Then tbl_router_depots.CancelUpdate()
        Resume Ende

    End Sub

    ''' <summary>
    ''' Writes one NETWORK line into network_table through its own recordset, opened and closed for
    ''' this line like the ascode, business unit and version writers. File fields 1 to 4 go to
    ''' networkcode, bucode, countrycode and networkname.
    ''' </summary>
    Public Sub Schreibe_in_Network_Tabelle(ByVal GesStr As String)
        Dim rstADODB As ADODB.Recordset
        Dim j1 As Integer, ZeilenStr As String
        Dim ColStr As String
        Dim MsgStr As String


        rstADODB = New Recordset

        On Error GoTo ErrorHandler

        schreiben_ok_flag = 0

        rstADODB.Open("network_table", GeoRouterCurrentDB, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        rstADODB.AddNew()

        '----------------------------------------------------------------------------------------------------------------------
        'networkcode
        j1 = 1
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(1).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(1).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(0).Value = DBNull.Value
            Else
                rstADODB.Fields(0).Value = ColStr
            End If
        End If

        'bucode
        j1 = 2
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(1).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(1).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(1).Value = DBNull.Value
            Else
                rstADODB.Fields(1).Value = ColStr
            End If
        End If

        'countrycode
        j1 = 3
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(2).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(2).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(2).Value = DBNull.Value
            Else
                rstADODB.Fields(2).Value = ColStr
            End If
        End If

        'networkname
        j1 = 4
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(3).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(3).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(3).Value = DBNull.Value
            Else
                rstADODB.Fields(3).Value = ColStr
            End If
        End If

        rstADODB.Update()

        rstADODB.Close()

        schreiben_ok_flag = 1

Ende:
        Exit Sub

ErrorHandler:
        'Fehlertabelle schreiben
        ShowError_Protokoll()
        MsgStr = "Funktion Schreibe_in_Network_Tabelle"
        Dim ix As Integer : For ix = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Progress_Label.Refresh()
        System.Threading.Thread.Sleep(2000)
        GALSABEX_WebForm.Progress_Label.Text = ""
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")
        protokoll_writer.WriteLine(GesStr)
        protokoll_writer.WriteLine(" ")
        If rstADODB.EditMode = EditModeEnum.adEditAdd Then rstADODB.CancelUpdate()
        If rstADODB.State = ObjectStateEnum.adStateOpen Then rstADODB.Close()
        Resume Ende
    End Sub

    ''' <summary>
    ''' Writes one SOSERVICEINFO line: socode and sofieldinfo come from fields 1 and 2, and country
    ''' comes from Land, which the caller takes from the record type after its first dot. An empty
    ''' Land leaves the country column unassigned.
    ''' </summary>
    Public Sub Schreibe_in_Serviceinfo_Tabelle(ByVal GesStr As String, ByVal Land As String)
        Dim rstADODB As ADODB.Recordset
        Dim j1 As Integer, ZeilenStr As String
        Dim ColStr As String
        Dim MsgStr As String


        rstADODB = New Recordset

        On Error GoTo ErrorHandler

        schreiben_ok_flag = 0

        rstADODB.Open("soserviceinfo_table", GeoRouterCurrentDB, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        rstADODB.AddNew()

        '----------------------------------------------------------------------------------------------------------------------
        'socode
        j1 = 1
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(0).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(0).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(0).Value = DBNull.Value
            Else
                rstADODB.Fields(0).Value = ColStr
            End If
        End If

        'sofieldinfo
        j1 = 2
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(1).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(1).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(1).Value = DBNull.Value
            Else
                rstADODB.Fields(1).Value = ColStr
            End If
        End If

        'country
        j1 = 3
        ' Land is written as passed in, without the trim and DefinedSize cut the line fields get;
        ' for the record type SOSERVICEINFO.DE it is "DE".
        If Len(Land) > 0 Then
            rstADODB.Fields(2).Value = Land
        End If

        rstADODB.Update()

        rstADODB.Close()

        schreiben_ok_flag = 1

Ende:
        Exit Sub

ErrorHandler:
        'Fehlertabelle schreiben
        ShowError_Protokoll()
        MsgStr = "Funktion Schreibe_in_Serviceinfo_Tabelle"
        Dim ix As Integer : For ix = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Progress_Label.Refresh()
        System.Threading.Thread.Sleep(2000)
        GALSABEX_WebForm.Progress_Label.Text = ""
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")
        protokoll_writer.WriteLine(GesStr)
        protokoll_writer.WriteLine(" ")
        If rstADODB.EditMode = EditModeEnum.adEditAdd Then rstADODB.CancelUpdate()
        If rstADODB.State = ObjectStateEnum.adStateOpen Then rstADODB.Close()
        Resume Ende

    End Sub

    ''' <summary>
    ''' Imports the router file ImpFileName into the existing database at GeoRouter_Datenbankname,
    ''' replacing the contents of ten tables. Returns 0 when the first line of the file is empty,
    ''' when an error occurs outside the writers, or when the test after the loop rejects the
    ''' counts, in which case the database file is deleted. Otherwise it returns the result of the
    ''' compaction, which is 1 when the compacted file has taken the database's place.
    ''' </summary>
    Public Function GeoRouterImp_Neu(ByVal ImpFileName As String) As Integer
        Dim GesStr As String, j As Integer
        Dim MsgStr As String
        Dim GeoRouterConnection_String As String

        On Error GoTo ErrorHandler

        ' The counters are module fields that keep their values between calls, so every import
        ' starts by resetting them.
        GeoRouterImp_Neu = 0
        einlesen_vollständig = 0
        einlese_zeilen = 0
        fehler_zeilen = 0
        memo_zeilen = 0

        MsgStr = "Datei " & ImpFileName & " wird überprüft"
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")

        'Check, ob IMPFILE überhaupt Datensätze enthällt
        Dim CheckFile As StreamReader
        ' Only the first line is checked. ReadLine returns Nothing for an empty file and "" for a
        ' file that starts with a line break, and both count as no data, so a file with a blank
        ' first line and data below it is rejected too.
        CheckFile = New StreamReader(ImpFileName)
        GesStr = CheckFile.ReadLine()
        CheckFile.Close()
        If Not (Len(GesStr) = 0 Or GesStr Is Nothing) Then
            GoTo Routerdatei_in_Ordnung
        End If

        'Router-Datei hat keine Daten enthalten
        MsgStr = "Keine Daten in der Router-Datei gefunden"
        Dim ix As Integer : For ix = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Progress_Label.Refresh()
        System.Threading.Thread.Sleep(2000)
        GALSABEX_WebForm.Progress_Label.Text = ""
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")
        ' This exit returns 0 before the database is opened or any table is emptied, so the
        ' previous data stays in place.
        Exit Function

Routerdatei_in_Ordnung:

        ' GeoRouterCurrentDB is the connection every writer uses, directly or through the shared
        ' recordsets. It has to stay open for the whole read loop.
        GeoRouterCurrentDB = New Connection
        GeoRouterConnection_String = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                "Data Source=" & GeoRouter_Datenbankname
        ' Opening fails when the file is missing, for instance after a rejected import has deleted
        ' it. The error handler then returns 0 without any table having been touched.
        GeoRouterCurrentDB.Open(GeoRouterConnection_String)

        MsgStr = "Router-Daten werden eingelesen..."
        Dim iy As Integer : For iy = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        ' Unlike the other messages, this one is neither cleared nor followed by a sleep, so it
        ' stays on the label while the loop runs.
        GALSABEX_WebForm.Progress_Label.Refresh()
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")

        ' Router-Datei öffnen
        SetHourGlass(GALSABEX_WebForm)

        Dim rdr As StreamReader
        Dim MerkStr As String, j1 As Integer
        Dim Semicolon As String

        ' The delimiter is kept in one variable that is used both for splitting the line and for
        ' closing its last field.
        Semicolon = ";"


        ' First, delete all previous rows from table.
        Dim strSQL As String
        ' The ten tables are emptied before any line is read. From here on the old rows are gone,
        ' whether the import is accepted or the file is deleted at the end. version_table is not
        ' in this list.
        strSQL = "DELETE * FROM country_table"
        GeoRouterCurrentDB.Execute(strSQL)
        strSQL = "DELETE * FROM postcode_table"
        GeoRouterCurrentDB.Execute(strSQL)
        strSQL = "DELETE * FROM customerroute_table"
        GeoRouterCurrentDB.Execute(strSQL)
        strSQL = "DELETE * FROM businessunit_table"
        GeoRouterCurrentDB.Execute(strSQL)
        strSQL = "DELETE * FROM ascode_table"
        GeoRouterCurrentDB.Execute(strSQL)
        strSQL = "DELETE * FROM socode_table"
        GeoRouterCurrentDB.Execute(strSQL)
        strSQL = "DELETE * FROM customerr3osort_table"
        GeoRouterCurrentDB.Execute(strSQL)
        strSQL = "DELETE * FROM depots_table"
        GeoRouterCurrentDB.Execute(strSQL)
        strSQL = "DELETE * FROM network_table"
        GeoRouterCurrentDB.Execute(strSQL)
        strSQL = "DELETE * FROM soserviceinfo_table"
        GeoRouterCurrentDB.Execute(strSQL)

        ' The six shared recordsets are opened once, after the deletes, for the country, postcode,
        ' socode, depots, customer route and customerr3osort writers. Those writers only call
        ' AddNew and Update on them. A keyset cursor with optimistic locking gives an updatable
        ' recordset, so rows can be added through it.
        tbl_router_country.Open("country_table", GeoRouterCurrentDB, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        tbl_router_postcode.Open("postcode_table", GeoRouterCurrentDB, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        tbl_router_socode.Open("socode_table", GeoRouterCurrentDB, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        tbl_router_depots.Open("depots_table", GeoRouterCurrentDB, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        tbl_router_Customerroute.Open("Customerroute_table", GeoRouterCurrentDB, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        tbl_router_Customerr3osort.Open("Customerr3osort_table", GeoRouterCurrentDB, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)


        ' The file is opened a second time, from the start, because the check above closed its own
        ' reader after one line.
        rdr = New StreamReader(ImpFileName)


        ' Lines are built one character at a time. CR and LF are dropped, and a line ends after an
        ' LF or at the end of the file. A bare CR therefore does not end a line, and a file with
        ' CR-only line breaks arrives as one long line.
        While rdr.Peek <> -1

            GesStr = ""

            ' Peek has just shown that a character is there, so this Read returns one. If that
            ' character is an LF, the inner loop does not run and the line is empty.
            MerkStr = ChrW(rdr.Read())

            If MerkStr <> vbCr And MerkStr <> vbLf Then
                GesStr = MerkStr
            End If

            While rdr.Peek <> -1 And (MerkStr <> vbLf)
                MerkStr = ChrW(rdr.Read())
                If MerkStr <> vbCr And MerkStr <> vbLf Then
                    GesStr = GesStr & MerkStr
                End If
            End While

            ' Lines that start with # or with any control character are skipped, and "#End" in any
            ' case and with surrounding spaces marks the file as complete. AndAlso matters here:
            ' Asc on an empty string would raise, and an empty line has to reach the check below
            ' instead.
            If Mid(GesStr, 1, 1) = "#" Or (Len(GesStr) > 0 AndAlso Asc(Mid(GesStr, 1, 1)) < 32) Then
                If UCase(Trim(GesStr)) = UCase("#End") Then
                    einlesen_vollständig = 1
                End If
                GoTo Schleifenende

            End If

            ' Empty lines are skipped but still counted in einlese_zeilen. This check must stay
            ' ahead of the next one: with GesStr empty, Mid would get a start of 0 and raise, and
            ' that error would end the whole import.
            If Len(GesStr) = 0 Then
                GoTo Schleifenende
            End If

            ' A closing semicolon is added when missing so the last field is delimited like the
            ' others: "NETWORK;N01;ABC" becomes "NETWORK;N01;ABC;", and field 2 then passes the
            ' gap test.
            If Mid(GesStr, Len(GesStr), 1) <> Semicolon Then
                GesStr = GesStr & Semicolon
            End If

            ' SemiIndex is reset for every line so that positions left from a longer previous line
            ' cannot pass as delimiters. -1 marks unused slots, and SemiIndex(0) = 0 acts as a
            ' delimiter just before the first character.
            For j = 0 To 200
                SemiIndex(j) = -1
            Next
            SemiIndex(0) = 0

            j = 1
            Dim NextStart As Integer, i As Integer
            NextStart = 1
            ' Stores each semicolon position, counted from 1, in SemiIndex(1), SemiIndex(2) and so
            ' on, and finally the 0 that InStr returns once none is left. For
            ' "POSTALCODE;DE;01000;" the entries are 11, 14, 20, 0. A line with more semicolons
            ' than SemiIndex can hold raises an index error here, which no writer traps, so it
            ' ends the whole import with 0.
            Do
                i = InStr(NextStart, GesStr, Semicolon)
                NextStart = i + 1
                SemiIndex(j) = i
                j = j + 1
            Loop Until i = 0

            Dim Kennung As String, KennungInd As Integer

            '----------------------------------------------------------------------------------------------------------------------
            'unterscheiden, welche Datenart vorliegt
            Kennung = ""

            ' The record type is field 0, between the delimiter at position 0 and the first
            ' semicolon; in the example above it is Mid(GesStr, 1, 10) = "POSTALCODE". A line that
            ' starts with a semicolon has an empty type and is passed over as unknown.
            j1 = 0
            If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
                Kennung = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            End If

            ' Record types are compared upper-cased, so "Version" and "VERSION" both select the
            ' version writer. Each branch adds a failed write to fehler_zeilen and jumps to the
            ' end of the loop body.
            If UCase(Kennung) = "VERSION" Then
                Schreibe_in_Version_Tabelle(GesStr)
                If schreiben_ok_flag = 0 Then
                    fehler_zeilen = fehler_zeilen + 1
                End If
                GoTo Schleifenende
            End If

            If UCase(Kennung) = "COUNTRY" Then
                Schreibe_in_Country_Tabelle(GesStr)
                If schreiben_ok_flag = 0 Then
                    fehler_zeilen = fehler_zeilen + 1
                End If
                GoTo Schleifenende
            End If

            ' The record type POSTALCODE selects the writer for postcode_table.
            If UCase(Kennung) = "POSTALCODE" Then
                Schreibe_in_Postcode_Tabelle(GesStr)
                If schreiben_ok_flag = 0 Then
                    fehler_zeilen = fehler_zeilen + 1
                End If
                GoTo Schleifenende
            End If

            If UCase(Kennung) = "CUSTOMERROUTE" Then
                Schreibe_in_Customerroute_Tabelle(GesStr)
                If schreiben_ok_flag = 0 Then
                    fehler_zeilen = fehler_zeilen + 1
                End If
                GoTo Schleifenende
            End If

            If UCase(Kennung) = "BUSINESSUNIT" Then
                Schreibe_in_Businessunit_Tabelle(GesStr)
                If schreiben_ok_flag = 0 Then
                    fehler_zeilen = fehler_zeilen + 1
                End If
                GoTo Schleifenende
            End If

            If UCase(Kennung) = "ASCODE" Then
                Schreibe_in_Ascode_Tabelle(GesStr)
                If schreiben_ok_flag = 0 Then
                    fehler_zeilen = fehler_zeilen + 1
                End If
                GoTo Schleifenende
            End If

            If UCase(Kennung) = "SOCODE" Then
                Schreibe_in_Socode_Tabelle(GesStr)
                If schreiben_ok_flag = 0 Then
                    fehler_zeilen = fehler_zeilen + 1
                End If
                GoTo Schleifenende
            End If

            If UCase(Kennung) = "CUSTOMERR3OSORT" Then
                Schreibe_in_Customerr3osort_Tabelle(GesStr)
                If schreiben_ok_flag = 0 Then
                    fehler_zeilen = fehler_zeilen + 1
                End If
                GoTo Schleifenende
            End If

            If UCase(Kennung) = "DEPOTS" Then
                Schreibe_in_Depots_Tabelle(GesStr)
                If schreiben_ok_flag = 0 Then
                    fehler_zeilen = fehler_zeilen + 1
                End If
                GoTo Schleifenende
            End If

            If UCase(Kennung) = "NETWORK" Then
                Schreibe_in_Network_Tabelle(GesStr)
                If schreiben_ok_flag = 0 Then
                    fehler_zeilen = fehler_zeilen + 1
                End If
                GoTo Schleifenende
            End If

            ' This test is case-sensitive and matches anywhere in the record type, so the file
            ' must contain SOSERVICEINFO in capitals.
            KennungInd = InStr(1, Kennung, "SOSERVICEINFO", CompareMethod.Binary)
            If KennungInd >= 1 Then
                ' Kennung beinhaltet "SOSERVICEINFO"

                'Länderkennung abtrennen
                Dim iLand As Integer
                Dim Land As String

                Land = ""

                ' The country is whatever follows the first dot. In "SOSERVICEINFO.DE" the dot is
                ' at position 14, so Land = Mid(Kennung, 15, 2) = "DE". Without a dot, or with the
                ' dot as the last character, Land stays empty.
                iLand = InStr(1, Kennung, ".", CompareMethod.Binary)
                If iLand >= 1 Then
                    ' Ländertrenner gefunden
                    If Len(Kennung) > iLand Then
                        Land = Mid(Kennung, iLand + 1, Len(Kennung) - iLand)
                    End If
                End If
                ' The whole line is passed, not only the part after the type. The writer reads
                ' from field 1 on through SemiIndex, which still describes this line.
                Schreibe_in_Serviceinfo_Tabelle(GesStr, Land)
                If schreiben_ok_flag = 0 Then
                    fehler_zeilen = fehler_zeilen + 1
                End If
            Else
                ' Any other record type is passed over without counting as an error; it only adds
                ' to einlese_zeilen.
                GoTo Schleifenende
            End If

Schleifenende:
            ' Every path through the loop body arrives here, so einlese_zeilen counts all lines
            ' read, not only the stored ones.
            einlese_zeilen = einlese_zeilen + 1
        End While

        schreiben_ok_flag = 1
        rdr.Close()

        ' The shared recordsets and then the connection are closed before the test below, because
        ' one branch deletes the file and the other compacts it.
        tbl_router_country.Close()
        tbl_router_postcode.Close()
        tbl_router_socode.Close()
        tbl_router_depots.Close()
        tbl_router_Customerr3osort.Close()
        tbl_router_Customerroute.Close()
        GeoRouterCurrentDB.Close()

        ' Router_OK_Flag is cleared first so that it ends as 1 only on the accepted branch.
        Router_OK_Flag = 0

        ' And binds tighter than Or: the import is rejected when the #End marker is missing and
        ' fewer than 100000 lines were read, or when more than 100 lines failed. Examples: no
        ' marker and 5000 lines is rejected; no marker, 120000 lines and 3 failures is accepted; a
        ' marker with 101 failures is rejected.
        If einlesen_vollständig = 0 And einlese_zeilen < 100000 Or fehler_zeilen > 100 Then
            'Fehlermeldung falls Einlesen der Routerdatei schief gegangen ist
            GeoRouterImp_Neu = 0
            MsgStr = "Fehler beim Einlesen der Router-Daten"
            Dim ia As Integer : For ia = 1 To 10000
                GALSABEX_WebForm.Progress_Label.Text = MsgStr
            Next
            GALSABEX_WebForm.Progress_Label.Refresh()
            System.Threading.Thread.Sleep(2000)
            GALSABEX_WebForm.Progress_Label.Text = ""
            protokoll_writer.WriteLine(MsgStr)
            protokoll_writer.WriteLine(" ")
            MsgStr = "Fehler-Zeilen: " & fehler_zeilen
            protokoll_writer.WriteLine(MsgStr)
            protokoll_writer.WriteLine(" ")
            ' Rejection deletes the whole database file. GeoRouter_Datenbankname then no longer
            ' exists, and Check_Georouter_Datenbank_schon_vorhanden returns 0 until
            ' New_GeoRouter_Datenbank creates it again.
            Kill(GeoRouter_Datenbankname)
        Else
            Router_OK_Flag = 1
            ' Compaction runs only after an accepted import and after GeoRouterCurrentDB is
            ' closed, because Jet cannot compact a database that still has an open connection.
            ' Its result is the import's: 0 where the compacted copy did not take the database's place.
            GeoRouterImp_Neu = Routerdatei_Entrümpeln()
            MsgStr = "Router-Daten eingelesen"
            Dim ib As Integer : For ib = 1 To 10000
                GALSABEX_WebForm.Progress_Label.Text = MsgStr
            Next
            GALSABEX_WebForm.Progress_Label.Refresh()
            System.Threading.Thread.Sleep(2000)
            GALSABEX_WebForm.Progress_Label.Text = ""
            protokoll_writer.WriteLine(MsgStr)
            protokoll_writer.WriteLine(" ")
            MsgStr = "Fehler-Zeilen: " & fehler_zeilen
            protokoll_writer.WriteLine(MsgStr)
            protokoll_writer.WriteLine(" ")
        End If

        ResetMouse(GALSABEX_WebForm)

Ende:
        Exit Function

' Errors outside the per-line writers end the whole import with result 0. The writers trap their
' own errors, so a bad data line does not land here. What the import left open is closed, so the
' next import can open it again.
ErrorHandler:
        ' rdr is still Nothing when the error happened before the second reader was opened, for
        ' example while opening the database or deleting rows.
        If Not rdr Is Nothing Then rdr.Close()
        If tbl_router_country.State = ObjectStateEnum.adStateOpen Then tbl_router_country.Close()
        If tbl_router_postcode.State = ObjectStateEnum.adStateOpen Then tbl_router_postcode.Close()
        If tbl_router_socode.State = ObjectStateEnum.adStateOpen Then tbl_router_socode.Close()
        If tbl_router_depots.State = ObjectStateEnum.adStateOpen Then tbl_router_depots.Close()
        If tbl_router_Customerr3osort.State = ObjectStateEnum.adStateOpen Then tbl_router_Customerr3osort.Close()
        If tbl_router_Customerroute.State = ObjectStateEnum.adStateOpen Then tbl_router_Customerroute.Close()
        If Not GeoRouterCurrentDB Is Nothing AndAlso GeoRouterCurrentDB.State = ObjectStateEnum.adStateOpen Then GeoRouterCurrentDB.Close()
        ResetMouse(GALSABEX_WebForm)
        GALSABEX_WebForm.Progress_Label.Text = ""
        GeoRouterImp_Neu = 0
        ' Two error numbers skip the generic report: 3343 logs the format message, and 32755
        ' returns without any message. Both leave the result at 0, as does every other path out of
        ' this handler.
        If Err.Number = 3343 Then
            'Datei liegt nicht im erwarteten Format vor
            MsgStr = "Datei liegt nicht im erwarteten Format vor"
            Dim ii As Integer : For ii = 1 To 10000
                GALSABEX_WebForm.Progress_Label.Text = MsgStr
            Next
            GALSABEX_WebForm.Progress_Label.Refresh()
            System.Threading.Thread.Sleep(2000)
            GALSABEX_WebForm.Progress_Label.Text = ""
            protokoll_writer.WriteLine(MsgStr)
            protokoll_writer.WriteLine(" ")
            Exit Function
        End If

        If Err.Number = 32755 Then 'Aktion wurde abgebrochen
            Exit Function
        End If

        ' Any other error is shown through ShowError_Protokoll and logged with the routine name.
        ' The ten tables may already be empty by then, but the file is not deleted on this path.
        ShowError_Protokoll()
        MsgStr = "Funktion GeoRouterImp_Neu"
        Dim ic As Integer : For ic = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Progress_Label.Refresh()
        System.Threading.Thread.Sleep(2000)
        GALSABEX_WebForm.Progress_Label.Text = ""
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")
        Resume Ende

    End Function

    ''' <summary>
    ''' Writes one POSTALCODE line through the shared tbl_router_postcode: fields 1 to 4 go to
    ''' countrycode, beginpostcode, endpostcode and postcodetype. The first three are cut to their
    ''' column size. postcodetype is trimmed but written without the DefinedSize cut.
    ''' </summary>
    Public Sub Schreibe_in_Postcode_Tabelle(ByVal GesStr As String)
        Dim j1 As Integer, ZeilenStr As String
        Dim ColStr As String
        Dim MsgStr As String

        On Error GoTo ErrorHandler

        schreiben_ok_flag = 0

        tbl_router_postcode.AddNew()

        'countrycode
        j1 = 1
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_postcode.Fields(0).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_postcode.Fields(0).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_postcode.Fields(0).Value = DBNull.Value
            Else
                tbl_router_postcode.Fields(0).Value = ColStr
            End If
        End If

        'beginpostcode
        j1 = 2
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_postcode.Fields(1).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_postcode.Fields(1).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_postcode.Fields(1).Value = DBNull.Value
            Else
                tbl_router_postcode.Fields(1).Value = ColStr
            End If
        End If

        'endpostcode
        j1 = 3
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_postcode.Fields(2).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_postcode.Fields(2).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_postcode.Fields(2).Value = DBNull.Value
            Else
                tbl_router_postcode.Fields(2).Value = ColStr
            End If
        End If

        'postcodetype
        j1 = 4
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) = 0 Then
                tbl_router_postcode.Fields(3).Value = DBNull.Value
            Else
                tbl_router_postcode.Fields(3).Value = ZeilenStr
            End If
        End If

        tbl_router_postcode.Update()

        schreiben_ok_flag = 1

Ende:
        Exit Sub

' Each failed line costs at least two seconds of sleep for its status message. 100 failed lines,
' the most an accepted import allows, add over three minutes to the run.
ErrorHandler:
        'Fehlertabelle schreiben
        ShowError_Protokoll()
        MsgStr = "Funktion Schreibe_in_Postcode_Tabelle"
        Dim ix As Integer : For ix = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Progress_Label.Refresh()
        System.Threading.Thread.Sleep(2000)
        GALSABEX_WebForm.Progress_Label.Text = ""
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")
        protokoll_writer.WriteLine(GesStr)
        protokoll_writer.WriteLine(" ")
        If tbl_router_postcode.EditMode = EditModeEnum.adEditAdd Then tbl_router_postcode.CancelUpdate()
        Resume Ende
    End Sub

    ''' <summary>
    ''' Writes one CUSTOMERROUTE line through the shared tbl_router_Customerroute, twelve fields to
    ''' twelve columns in order. Text fields are cut to their column size, the socodes and soascodes
    ''' memo fields are stored whole, and priority is converted with CInt when it is numeric.
    ''' </summary>
    Public Sub Schreibe_in_Customerroute_Tabelle(ByVal GesStr As String)
        Dim j1 As Integer, ZeilenStr As String
        Dim ColStr As String
        Dim MsgStr As String

        On Error GoTo ErrorHandler

        schreiben_ok_flag = 0

        tbl_router_Customerroute.AddNew()

        'bucode
        j1 = 1
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute.Fields(0).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute.Fields(0).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute.Fields(0).Value = DBNull.Value
            Else
                tbl_router_Customerroute.Fields(0).Value = ColStr
            End If
        End If

        'destinationcountrycode
        j1 = 2
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute.Fields(1).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute.Fields(1).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute.Fields(1).Value = DBNull.Value
            Else
                tbl_router_Customerroute.Fields(1).Value = ColStr
            End If
        End If

        'tradestatus
        j1 = 3
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute.Fields(2).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute.Fields(2).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute.Fields(2).Value = DBNull.Value
            Else
                tbl_router_Customerroute.Fields(2).Value = ColStr
            End If
        End If

        'beginpostcode
        j1 = 4
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute.Fields(3).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute.Fields(3).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute.Fields(3).Value = DBNull.Value
            Else
                tbl_router_Customerroute.Fields(3).Value = ColStr
            End If
        End If

        'endpostcode
        j1 = 5
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute.Fields(4).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute.Fields(4).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute.Fields(4).Value = DBNull.Value
            Else
                tbl_router_Customerroute.Fields(4).Value = ColStr
            End If
        End If

        'socodes
        j1 = 6
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) = 0 Then
                tbl_router_Customerroute.Fields(5).Value = DBNull.Value
            Else
                tbl_router_Customerroute.Fields(5).Value = ZeilenStr
            End If
        End If

        'soascodes
        j1 = 7
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) = 0 Then
                tbl_router_Customerroute.Fields(6).Value = DBNull.Value
            Else
                tbl_router_Customerroute.Fields(6).Value = ZeilenStr
            End If
        End If

        'priority
        j1 = 8
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) = 0 Then
                tbl_router_Customerroute.Fields(7).Value = DBNull.Value
            Else
                ' CInt rounds a fractional priority to the nearest integer, with halves going to
                ' the even number, so "2.5" becomes 2 and "3.5" becomes 4. A numeric value outside
                ' the Integer range raises an overflow, which the handler turns into a failed
                ' line.
                If IsNumeric(ZeilenStr) Then
                    tbl_router_Customerroute.Fields(7).Value = CInt(ZeilenStr)
                End If
            End If
        End If

        'ddepots
        j1 = 9
        ' ddepots allows seven characters, the width of geopostdepotnumber in depots_table; a
        ' longer depot number keeps its first seven characters.
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute.Fields(8).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute.Fields(8).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute.Fields(8).Value = DBNull.Value
            Else
                tbl_router_Customerroute.Fields(8).Value = ColStr
            End If
        End If

        'ssort
        j1 = 10
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute.Fields(9).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute.Fields(9).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute.Fields(9).Value = DBNull.Value
            Else
                tbl_router_Customerroute.Fields(9).Value = ColStr
            End If
        End If

        'partnercode
        j1 = 11
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute.Fields(10).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute.Fields(10).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute.Fields(10).Value = DBNull.Value
            Else
                tbl_router_Customerroute.Fields(10).Value = ColStr
            End If
        End If

        'dsort
        j1 = 12
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute.Fields(11).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute.Fields(11).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute.Fields(11).Value = DBNull.Value
            Else
                tbl_router_Customerroute.Fields(11).Value = ColStr
            End If
        End If

        tbl_router_Customerroute.Update()

        schreiben_ok_flag = 1

Ende:
        Exit Sub

ErrorHandler:
        'Fehlertabelle schreiben
        ShowError_Protokoll()
        MsgStr = "Funktion Schreibe_in_Customerroute_Tabelle"
        Dim ix As Integer : For ix = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Progress_Label.Refresh()
        System.Threading.Thread.Sleep(2000)
        GALSABEX_WebForm.Progress_Label.Text = ""
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")
        protokoll_writer.WriteLine(GesStr)
        protokoll_writer.WriteLine(" ")
        If tbl_router_Customerroute.EditMode = EditModeEnum.adEditAdd Then tbl_router_Customerroute.CancelUpdate()
        Resume Ende
    End Sub

    ''' <summary>
    ''' Writes one BUSINESSUNIT line into businessunit_table through a recordset opened and closed
    ''' for this line only. Fields 1 to 9 go to the nine columns in order, each trimmed, cut to
    ''' size, and stored as Null when it holds only spaces.
    ''' </summary>
    Public Sub Schreibe_in_Businessunit_Tabelle(ByVal GesStr As String)
        Dim rstADODB As ADODB.Recordset
        Dim j1 As Integer, ZeilenStr As String
        Dim ColStr As String
        Dim MsgStr As String


        rstADODB = New Recordset

        On Error GoTo ErrorHandler

        schreiben_ok_flag = 0

        rstADODB.Open("businessunit_table", GeoRouterCurrentDB, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        rstADODB.AddNew()

        '----------------------------------------------------------------------------------------------------------------------
        'bualphastr
        j1 = 1
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(0).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(0).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If

            If Len(ColStr) = 0 Then
                rstADODB.Fields(0).Value = DBNull.Value
            Else
                rstADODB.Fields(0).Value = ColStr
            End If
        End If

        'bucode
        j1 = 2
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(1).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(1).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(1).Value = DBNull.Value
            Else
                rstADODB.Fields(1).Value = ColStr
            End If
        End If

        'buname
        j1 = 3
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(2).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(2).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(2).Value = DBNull.Value
            Else
                rstADODB.Fields(2).Value = ColStr
            End If
        End If

        'budefaultcountry
        j1 = 4
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(3).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(3).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(3).Value = DBNull.Value
            Else
                rstADODB.Fields(3).Value = ColStr
            End If
        End If

        'typeofbu
        j1 = 5
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(4).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(4).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(4).Value = DBNull.Value
            Else
                rstADODB.Fields(4).Value = ColStr
            End If
        End If

        'bufinancialgroup
        j1 = 6
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(5).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(5).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(5).Value = DBNull.Value
            Else
                rstADODB.Fields(5).Value = ColStr
            End If
        End If

        'bugeographgroup
        j1 = 7
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(6).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(6).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(6).Value = DBNull.Value
            Else
                rstADODB.Fields(6).Value = ColStr
            End If
        End If

        'butechnicalgroup
        j1 = 8
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(7).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(7).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(7).Value = DBNull.Value
            Else
                rstADODB.Fields(7).Value = ColStr
            End If
        End If

        'dpdcontact
        j1 = 9
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(8).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(8).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(8).Value = DBNull.Value
            Else
                rstADODB.Fields(8).Value = ColStr
            End If
        End If

        rstADODB.Update()

        rstADODB.Close()

        schreiben_ok_flag = 1

Ende:
        Exit Sub

ErrorHandler:
        'Fehlertabelle schreiben
        ShowError_Protokoll()
        MsgStr = "Funktion Schreibe_in_Businessunit_Tabelle"
        Dim ix As Integer : For ix = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Progress_Label.Refresh()
        System.Threading.Thread.Sleep(2000)
        GALSABEX_WebForm.Progress_Label.Text = ""
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")
        protokoll_writer.WriteLine(GesStr)
        protokoll_writer.WriteLine(" ")
        If rstADODB.EditMode = EditModeEnum.adEditAdd Then rstADODB.CancelUpdate()
        If rstADODB.State = ObjectStateEnum.adStateOpen Then rstADODB.Close()
        Resume Ende

    End Sub

    ''' <summary>
    ''' Writes one VERSION line into version_table through its own recordset. versionnumber and
    ''' barcodeid are text, cut to 8 and 1 characters; validfrom and validto are stored through CLng
    ''' when numeric. GeoRouterImp_Neu does not empty version_table, so rows from earlier imports
    ''' stay next to the new ones.
    ''' </summary>
    Public Sub Schreibe_in_Version_Tabelle(ByVal GesStr As String)
        Dim rstADODB As ADODB.Recordset
        Dim j1 As Integer, ZeilenStr As String
        Dim ColStr As String
        Dim MsgStr As String

        rstADODB = New Recordset

        On Error GoTo ErrorHandler

        schreiben_ok_flag = 0

        rstADODB.Open("version_table", GeoRouterCurrentDB, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        rstADODB.AddNew()

        '----------------------------------------------------------------------------------------------------------------------
        'versionnumber
        j1 = 1
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(0).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(0).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If

            If Len(ColStr) = 0 Then
                rstADODB.Fields(0).Value = DBNull.Value
            Else
                rstADODB.Fields(0).Value = ColStr
            End If
        End If

        'validfrom
        j1 = 2

        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))

            If Len(ZeilenStr) = 0 Then
                rstADODB.Fields(1).Value = DBNull.Value
            Else
                If IsNumeric(ZeilenStr) Then
                    ' CLng rounds to a whole number, with halves going to the even number, before
                    ' the value goes into the Double column, so "7.6" is stored as 8 and "6.5" as
                    ' 6. A non-numeric value leaves the column unassigned without failing the
                    ' line.
                    rstADODB.Fields(1).Value = CLng(ZeilenStr)
                End If
            End If

        End If

        'validto
        j1 = 3
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))

            If Len(ZeilenStr) = 0 Then
                rstADODB.Fields(2).Value = DBNull.Value
            Else
                If IsNumeric(ZeilenStr) Then
                    rstADODB.Fields(2).Value = CLng(ZeilenStr)
                End If
            End If

        End If

        'barcodeid
        j1 = 4
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(3).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(3).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                rstADODB.Fields(3).Value = DBNull.Value
            Else
                rstADODB.Fields(3).Value = ColStr
            End If
        End If

        rstADODB.Update()

        rstADODB.Close()

        schreiben_ok_flag = 1

Ende:
        Exit Sub

ErrorHandler:
        'Fehlertabelle schreiben
        ShowError_Protokoll()
        MsgStr = "Funktion Schreibe_in_Version_Tabelle"
        Dim ix As Integer : For ix = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Progress_Label.Refresh()
        System.Threading.Thread.Sleep(2000)
        GALSABEX_WebForm.Progress_Label.Text = ""
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")
        protokoll_writer.WriteLine(GesStr)
        protokoll_writer.WriteLine(" ")
        If rstADODB.EditMode = EditModeEnum.adEditAdd Then rstADODB.CancelUpdate()
        If rstADODB.State = ObjectStateEnum.adStateOpen Then rstADODB.Close()
        Resume Ende
    End Sub

    ''' <summary>
    ''' Writes one COUNTRY line through the shared tbl_router_country, eleven fields to eleven
    ''' columns in order. Text fields are cut to their column size. flagpostcodeno goes through CInt
    ''' and flagneedstate is assigned as the numeric string, both only when IsNumeric accepts them.
    ''' </summary>
    Public Sub Schreibe_in_Country_Tabelle(ByVal GesStr As String)
        Dim j1 As Integer, ZeilenStr As String
        Dim ColStr As String
        Dim MsgStr As String

        On Error GoTo ErrorHandler

        schreiben_ok_flag = 0

        tbl_router_country.AddNew()

        'countrycode
        j1 = 1
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            ' countrycode holds two characters, so a field " DEU " trims to "DEU" and is stored as
            ' "DE".
            If Len(ZeilenStr) > tbl_router_country.Fields(0).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_country.Fields(0).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_country.Fields(0).Value = DBNull.Value
            Else
                tbl_router_country.Fields(0).Value = ColStr
            End If
        End If

        'isonumcountrycode
        j1 = 2
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_country.Fields(1).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_country.Fields(1).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_country.Fields(1).Value = DBNull.Value
            Else
                tbl_router_country.Fields(1).Value = ColStr
            End If
        End If

        'isoalpha3Countrycode
        j1 = 3
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_country.Fields(2).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_country.Fields(2).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_country.Fields(2).Value = DBNull.Value
            Else
                tbl_router_country.Fields(2).Value = ColStr
            End If
        End If

        'destinationlanguages
        j1 = 4
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_country.Fields(3).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_country.Fields(3).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_country.Fields(3).Value = DBNull.Value
            Else
                tbl_router_country.Fields(3).Value = ColStr
            End If
        End If

        'flagpostcodeno
        j1 = 5
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) = 0 Then
                tbl_router_country.Fields(4).Value = DBNull.Value
            Else
                If IsNumeric(ZeilenStr) Then
                    tbl_router_country.Fields(4).Value = CInt(ZeilenStr)
                End If
            End If
        End If

        'postcodepattern
        j1 = 6
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_country.Fields(5).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_country.Fields(5).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_country.Fields(5).Value = DBNull.Value
            Else
                tbl_router_country.Fields(5).Value = ColStr
            End If
        End If

        'flagneedstate
        j1 = 7
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) = 0 Then
                tbl_router_country.Fields(6).Value = DBNull.Value
            Else
                If IsNumeric(ZeilenStr) Then
                    tbl_router_country.Fields(6).Value = ZeilenStr
                End If
            End If
        End If

        'postcodevalidation
        j1 = 8
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_country.Fields(7).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_country.Fields(7).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_country.Fields(7).Value = DBNull.Value
            Else
                tbl_router_country.Fields(7).Value = ColStr
            End If
        End If

        'cityvalidation
        j1 = 9
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_country.Fields(8).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_country.Fields(8).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_country.Fields(8).Value = DBNull.Value
            Else
                tbl_router_country.Fields(8).Value = ColStr
            End If
        End If

        'freetradearea
        j1 = 10
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_country.Fields(9).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_country.Fields(9).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_country.Fields(9).Value = DBNull.Value
            Else
                tbl_router_country.Fields(9).Value = ColStr
            End If
        End If

        'dummycountrycode
        j1 = 11
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_country.Fields(10).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_country.Fields(10).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_country.Fields(10).Value = DBNull.Value
            Else
                tbl_router_country.Fields(10).Value = ColStr
            End If
        End If

        tbl_router_country.Update()

        schreiben_ok_flag = 1

Ende:
        Exit Sub

ErrorHandler:
        'Fehlertabelle schreiben
        ShowError_Protokoll()
        MsgStr = "Funktion Schreibe_in_Country_Tabelle"
        Dim ix As Integer : For ix = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Progress_Label.Refresh()
        System.Threading.Thread.Sleep(2000)
        GALSABEX_WebForm.Progress_Label.Text = ""
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")
        protokoll_writer.WriteLine(GesStr)
        protokoll_writer.WriteLine(" ")
        If tbl_router_country.EditMode = EditModeEnum.adEditAdd Then tbl_router_country.CancelUpdate()
        Resume Ende
    End Sub

    ''' <summary>
    ''' Returns 1 when a connection to GeoRouter_Datenbankname can be opened and closed again, and 0
    ''' when opening fails for any reason, such as a missing or unreadable file. Either way
    ''' GeoRouterCurrentDB is left holding a new, closed connection object.
    ''' </summary>
    Public Function Check_Georouter_Datenbank_schon_vorhanden() As Integer
        Dim GeoRouterConnection_String As String

        Try
            Check_Georouter_Datenbank_schon_vorhanden = 0

            GeoRouterCurrentDB = New Connection
            GeoRouterConnection_String = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                    "Data Source=" & GeoRouter_Datenbankname
            GeoRouterCurrentDB.Open(GeoRouterConnection_String)
            GeoRouterCurrentDB.Close()
            Check_Georouter_Datenbank_schon_vorhanden = 1

        Catch ex As Exception
            Check_Georouter_Datenbank_schon_vorhanden = 0
        End Try
    End Function

    ''' <summary>
    ''' This compacts the router database into a temporary ".$$$" file next to it, deletes the
    ''' original, and moves the compacted copy into its place. No connection to the database may be
    ''' open. It returns 1 once the compacted copy is in place, otherwise 0.
    ''' </summary>
    Public Function Routerdatei_Entrümpeln() As Integer
        Dim GRDatenbank_Name As String
        Dim DateinameStr As String
        Dim NameOhne As String
        Dim PfadStr As String
        Dim Connection_String As String
        Dim MsgStr As String

        On Error GoTo ErrorHandler

        SetHourGlass(GALSABEX_WebForm)

        MsgStr = "Routerdatei wird entrümpelt..."
        Dim ix As Integer : For ix = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Refresh()
        System.Threading.Thread.Sleep(2000)
        ' The database path is split with Dateiname, NameOhneKennung and Pfad. The temporary file
        ' is named NameOhne plus ".$$$" and sits in folder PfadStr.
        GRDatenbank_Name = GeoRouter_Datenbankname
        DateinameStr = Dateiname(GRDatenbank_Name)
        NameOhne = NameOhneKennung(DateinameStr)
        PfadStr = Pfad(GRDatenbank_Name)

        Connection_String = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
        "Data Source=" & GeoRouter_Datenbankname

        ' A backslash is inserted only when PfadStr does not already end in one. MsgStr is reused,
        ' first as the destination connection string for CompactDatabase and below as the plain
        ' path of the same .$$$ file. An empty PfadStr makes Mid raise here, because its start
        ' would be 0, and the result stays 0.
        If Mid(PfadStr, Len(PfadStr), 1) <> "\" Then
            MsgStr = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
            "Data Source=" & PfadStr & "\" & NameOhne & ".$$$"
        Else
            MsgStr = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
            "Data Source=" & PfadStr & NameOhne & ".$$$"
        End If


        Dim JetObj As JRO.JetEngine
        JetObj = New JRO.JetEngine
        ' CompactDatabase reads the source through Connection_String and writes the compacted copy
        ' to the .$$$ file. The original is deleted only after this call returns, so a failed
        ' compaction leaves the database untouched with result 0.
        JetObj.CompactDatabase(Connection_String, MsgStr)


        If Mid(PfadStr, Len(PfadStr), 1) <> "\" Then
            MsgStr = PfadStr & "\" & NameOhne & ".$$$"
        Else
            MsgStr = PfadStr & NameOhne & ".$$$"
        End If

        ' The original is deleted first and the copy moved in second. If File.Move fails after
        ' Kill, the data exists only in the .$$$ file and the result stays 0.
        Kill(GeoRouter_Datenbankname)
        File.Move(MsgStr, GeoRouter_Datenbankname)
        ' The result becomes 1 as soon as the move has succeeded. An error in the messages that
        ' follow goes to the handler, which does not reset it.
        Routerdatei_Entrümpeln = 1
        'Warten bis die Zeitlinie die Datei kopiert (hoffentlich) hat...
        MsgStr = ""
        Dim iw As Integer : For iw = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Refresh()
        System.Threading.Thread.Sleep(2000)
        MsgStr = "Routerdatei entrümpelt!"
        Dim ix2 As Integer : For ix2 = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Refresh()
        System.Threading.Thread.Sleep(2000)

        GALSABEX_WebForm.Progress_Label.Text = ""

        ResetMouse(GALSABEX_WebForm)

Ende:
        Exit Function

' Errors other than 32755 are shown through ShowError. The result is whatever had been set before
' the error: 0 up to the move, 1 after it.
ErrorHandler:
        ResetMouse(GALSABEX_WebForm)
        If Err.Number <> 32755 Then
            ShowError()
        End If
        Resume Ende

    End Function

    ''' <summary>
    ''' Parses the four VERSION fields the same way as Schreibe_in_Version_Tabelle, but into the
    ''' local strings VersionStr, ValidFromStr, ValidToStr and BarCodeStr instead of the recordset's
    ''' fields. It opens version_table per call, sets schreiben_ok_flag to 1 only after Update and
    ''' Close, and logs the same routine name as Schreibe_in_Version_Tabelle on error.
    ''' </summary>
    Public Sub Schreibe_in_Version_Tabelle_Variante2(ByVal GesStr As String)
        Dim j1 As Integer, ZeilenStr As String, ColStr As String
        Dim MsgStr As String
        Dim VersionStr As String
        Dim ValidFromStr, ValidToStr As String
        Dim BarCodeStr As String

        Dim rstADODB As ADODB.Recordset
        rstADODB = New Recordset

        On Error GoTo ErrorHandler

        schreiben_ok_flag = 0

        'version_table öffnen und Daten speichern
        rstADODB.Open("version_table", GeoRouterCurrentDB, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        rstADODB.AddNew()

        'versionnumber
        j1 = 1
        VersionStr = ""
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(0).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(0).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                VersionStr = ""
            Else
                VersionStr = ColStr
            End If
        End If

        'validfrom
        ValidFromStr = ""
        j1 = 2
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) = 0 Then
                ValidFromStr = ""
            Else
                If IsNumeric(ZeilenStr) Then
                    ValidFromStr = ZeilenStr
                End If
            End If
        End If
        'validto
        ValidToStr = ""
        j1 = 3
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) = 0 Then
                ValidToStr = ""
            Else
                If IsNumeric(ZeilenStr) Then
                    ' validto is passed through CLng and back to text, so "12.5" becomes "12",
                    ' while validfrom keeps the numeric string exactly as read.
                    ValidToStr = CStr(CLng(ZeilenStr))
                End If
            End If
        End If

        'barcodeid
        BarCodeStr = ""
        j1 = 4
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > rstADODB.Fields(3).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, rstADODB.Fields(3).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                BarCodeStr = ""
            Else
                BarCodeStr = ColStr
            End If
        End If

        'Daten in Version_Table schreiben
        rstADODB.Update()
        rstADODB.Close()
        schreiben_ok_flag = 1

Ende:
        Exit Sub


ErrorHandler:
        'Fehlertabelle schreiben
        ShowError_Protokoll()
        MsgStr = "Funktion Schreibe_in_Version_Tabelle"
        Dim ix As Integer : For ix = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Progress_Label.Refresh()
        System.Threading.Thread.Sleep(2000)
        GALSABEX_WebForm.Progress_Label.Text = ""
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")
        protokoll_writer.WriteLine(GesStr)
        protokoll_writer.WriteLine(" ")
        Resume Ende

    End Sub

    ''' <summary>
    ''' Reads the folder for log copies from the first line of protokoll_kopie_pfad.txt in actpfad
    ''' into protokoll_kopie_pfad_str, the target that Datensicherung_Protokolldatei copies into.
    ''' The field is cleared first, so it stays empty when the file is missing.
    ''' </summary>
    Public Sub Check_Protokoll_Kopie_Pfad()
        protokoll_kopie_pfad_str = ""

        Dim PfadStr As String
        Dim rdr As StreamReader

        On Error GoTo ErrorHandler

        If Mid(actpfad, Len(actpfad), 1) <> "\" Then
            PfadStr = actpfad & "\protokoll_kopie_pfad.txt"
        Else
            PfadStr = actpfad & "protokoll_kopie_pfad.txt"
        End If

        rdr = New StreamReader(PfadStr)
        protokoll_kopie_pfad_str = rdr.ReadLine()
        rdr.Close()

ResumeHandler:
        Exit Sub

ErrorHandler:
        'Datei nicht vorhanden: nichts gemacht

        ErrorStr = Err.Number
        ' ErrorStr takes Err.Number as text, so 53 and 76 are compared as strings; the handler
        ' treats them as the missing-file case and stays silent. Anything else, including an empty
        ' actpfad that makes Mid raise, is shown and named in a message box, and the reader is
        ' closed when it exists.
        If ErrorStr <> "53" And ErrorStr <> "76" Then
            If Not rdr Is Nothing Then rdr.Close()
            ShowError()
            MsgBox("Funktion Check_Protokoll_Kopie_Pfad", MsgBoxStyle.Information)
        End If

        Resume ResumeHandler
    End Sub



    ''' <summary>
    ''' Copies georoute_protokoll.txt from actpfad into the folder held in protokoll_kopie_pfad_str.
    ''' The copy is named georoute_protokoll_ followed by a 14-digit local timestamp in
    ''' yyyyMMddHHmmss form, with no extension. It relies on Check_Protokoll_Kopie_Pfad having
    ''' filled that folder beforehand.
    ''' </summary>
    Public Sub Datensicherung_Protokolldatei()
        Dim PfadName As String
        Dim ZielName As String

        On Error GoTo ErrorHandler

        ' Both paths get a backslash only when they do not already end in one. An empty actpfad or
        ' protokoll_kopie_pfad_str makes Mid raise, because its start would be 0, and the handler
        ' reports the error without copying anything.
        If Mid(actpfad, Len(actpfad), 1) <> "\" Then
            PfadName = actpfad & "\georoute_protokoll.txt"
        Else
            PfadName = actpfad & "georoute_protokoll.txt"
        End If

        'ZielName vorbereiten
        If Mid(protokoll_kopie_pfad_str, Len(protokoll_kopie_pfad_str), 1) <> "\" Then
            ZielName = protokoll_kopie_pfad_str & "\georoute_protokoll_" & Now.ToString("yyyyMMddHHmmss")
        Else
            ZielName = protokoll_kopie_pfad_str & "georoute_protokoll_" & Now.ToString("yyyyMMddHHmmss")
        End If

        ' FileCopy copies the log as it stands on disk at this moment. Copies made in different
        ' seconds get different names because the timestamp goes down to the second.
        FileCopy(PfadName, ZielName)

Ende:
        Exit Sub

ErrorHandler:
        ShowError()
        MsgBox("Funktion Datensicherung_Protokolldatei", MsgBoxStyle.Information)
        Resume Ende
    End Sub

    ''' <summary>
    ''' Uses the same field mapping as Schreibe_in_Customerroute_Tabelle, twelve fields to twelve
    ''' columns, but writes into tbl_router_Customerroute_de. That recordset must already be open
    ''' for adding rows when this writer is called.
    ''' </summary>
    Public Sub Schreibe_in_Customerroute_Tabelle_de(ByVal GesStr As String)
        Dim j1 As Integer, ZeilenStr As String
        Dim ColStr As String
        Dim MsgStr As String

        On Error GoTo ErrorHandler

        schreiben_ok_flag = 0

        tbl_router_Customerroute_de.AddNew()

        'bucode
        j1 = 1
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute_de.Fields(0).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute_de.Fields(0).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute_de.Fields(0).Value = DBNull.Value
            Else
                tbl_router_Customerroute_de.Fields(0).Value = ColStr
            End If
        End If

        'destinationcountrycode
        j1 = 2
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute_de.Fields(1).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute_de.Fields(1).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute_de.Fields(1).Value = DBNull.Value
            Else
                tbl_router_Customerroute_de.Fields(1).Value = ColStr
            End If
        End If

        'tradestatus
        j1 = 3
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute_de.Fields(2).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute_de.Fields(2).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute_de.Fields(2).Value = DBNull.Value
            Else
                tbl_router_Customerroute_de.Fields(2).Value = ColStr
            End If
        End If

        'beginpostcode
        j1 = 4
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute_de.Fields(3).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute_de.Fields(3).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute_de.Fields(3).Value = DBNull.Value
            Else
                tbl_router_Customerroute_de.Fields(3).Value = ColStr
            End If
        End If

        'endpostcode
        j1 = 5
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute_de.Fields(4).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute_de.Fields(4).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute_de.Fields(4).Value = DBNull.Value
            Else
                tbl_router_Customerroute_de.Fields(4).Value = ColStr
            End If
        End If

        'socodes
        j1 = 6
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) = 0 Then
                tbl_router_Customerroute_de.Fields(5).Value = DBNull.Value
            Else
                tbl_router_Customerroute_de.Fields(5).Value = ZeilenStr
            End If
        End If

        'soascodes
        j1 = 7
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) = 0 Then
                tbl_router_Customerroute_de.Fields(6).Value = DBNull.Value
            Else
                tbl_router_Customerroute_de.Fields(6).Value = ZeilenStr
            End If
        End If

        'priority
        j1 = 8
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) = 0 Then
                tbl_router_Customerroute_de.Fields(7).Value = DBNull.Value
            Else
                If IsNumeric(ZeilenStr) Then
                    ' As in the other customer route writer, CInt rounds halves to even and raises
                    ' on values outside the Integer range, and the handler then counts the line as
                    ' failed.
                    tbl_router_Customerroute_de.Fields(7).Value = CInt(ZeilenStr)
                End If
            End If
        End If

        'ddepots
        j1 = 9
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute_de.Fields(8).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute_de.Fields(8).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute_de.Fields(8).Value = DBNull.Value
            Else
                tbl_router_Customerroute_de.Fields(8).Value = ColStr
            End If
        End If

        'ssort
        j1 = 10
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute_de.Fields(9).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute_de.Fields(9).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute_de.Fields(9).Value = DBNull.Value
            Else
                tbl_router_Customerroute_de.Fields(9).Value = ColStr
            End If
        End If

        'partnercode
        j1 = 11
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute_de.Fields(10).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute_de.Fields(10).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute_de.Fields(10).Value = DBNull.Value
            Else
                tbl_router_Customerroute_de.Fields(10).Value = ColStr
            End If
        End If

        'dsort
        j1 = 12
        If SemiIndex(j1 + 1) - SemiIndex(j1) > 1 Then
            ZeilenStr = Trim(Mid(GesStr, SemiIndex(j1) + 1, SemiIndex(j1 + 1) - SemiIndex(j1) - 1))
            If Len(ZeilenStr) > tbl_router_Customerroute_de.Fields(11).DefinedSize Then
                ColStr = Mid(ZeilenStr, 1, tbl_router_Customerroute_de.Fields(11).DefinedSize)
            Else
                ColStr = ZeilenStr
            End If
            If Len(ColStr) = 0 Then
                tbl_router_Customerroute_de.Fields(11).Value = DBNull.Value
            Else
                tbl_router_Customerroute_de.Fields(11).Value = ColStr
            End If
        End If

        tbl_router_Customerroute_de.Update()

        schreiben_ok_flag = 1

Ende:
        Exit Sub

ErrorHandler:
        'Fehlertabelle schreiben
        ShowError_Protokoll()
        MsgStr = "Funktion Schreibe_in_Customerroute_Tabelle_de"
        Dim ix As Integer : For ix = 1 To 10000
            GALSABEX_WebForm.Progress_Label.Text = MsgStr
        Next
        GALSABEX_WebForm.Progress_Label.Refresh()
        System.Threading.Thread.Sleep(2000)
        GALSABEX_WebForm.Progress_Label.Text = ""
        protokoll_writer.WriteLine(MsgStr)
        protokoll_writer.WriteLine(" ")
        protokoll_writer.WriteLine(GesStr)
        protokoll_writer.WriteLine(" ")
        Resume Ende
    End Sub

End Module
