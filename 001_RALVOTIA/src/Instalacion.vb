''' <summary>
''' Runs a first-time setup against the database and the local disk, and shows progress for each
''' stage in a progress bar and label that are visible only while it runs. Programar calls the
''' stages in a fixed order. It creates tables and the connection directory, applies updates, drops
''' and then recreates views, triggers and procedures, and inserts registration records. Only when
''' Form2 is active does it register the client, product and connection in the cloud. Finally it
''' removes folders of older versions and reloads the company image. Any exception skips the
''' remaining stages and appears in a single error box.
''' </summary>
Module Instalacion

    ''' <summary>
    ''' The percentage text is Value*100/Maximum rounded by CLng, so with Maximum fixed at 100, a
    ''' value of 35 gives "35 %". Every stage runs on the calling thread, so Label.Refresh is what
    ''' paints each new text before the long call that follows it.
    ''' </summary>
    Public Sub Programar(ByRef ProgressBar As ProgressBar, Label As Label, Panel As Panel)
        Try
            ProgressBar.Maximum = 100
            ProgressBar.Minimum = 0
            Label.Visible = True
            Panel.Visible = True
            ProgressBar.Visible = True

            ' The first stage builds the tables and configuration records that every later stage
            ' reads or writes.
            ProgressBar.Value = 10
            Dim porciento As String = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Creando base de datos " & porciento
            Label.Refresh()
            CrearBaseDatos()
            CrearTablaParametros()
            CrearDirectorioConexiones()
            CrearTablaRegCNX()
            CrearTablaInstalaciones()
            CrearTablaConfigMELNEREX()
            CrearTablaOtrosImpuestos()
            CrearTablaProvinciasDGII()
            CrearTablaMunicipiosDGII()
            CrearTablaConfPrintServer()
            CrearTablaPrintServer()
            Crear_Estacion_SAESTA()
            CrearTabla_Conf_WhatsApp()
            CrearTabla_Envi_WhatsApp()

            ProgressBar.Value = 20
            porciento = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Actualizando " & porciento
            Label.Refresh()
            CajaDeActualizaciones()

            ProgressBar.Value = 30
            porciento = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Borrando Vistas " & porciento
            Label.Refresh()
            ' Views are dropped at 30% and recreated at 45%, and triggers and procedures follow
            ' the same drop-then-create order at 35–40%.
            Borrar_Vista_eNCF_SAFACT()
            Borrar_Vista_eNCF_SACOMP()
            Borrar_Vista_eNCF_SAIPAVTA()
            Borrar_Vista_eNCF_SAIPACOM()
            Borrar_Vista_eNCF_SAITEMFAC()
            Borrar_Vista_eNCF_SAITEMCOM()
            Borrar_Vista_eNCF_SATAXVTA()
            Borrar_Vista_eNCF_SATAXCOM()
            Borrar_Vista_VW_ADM_RALVOTIA_PRINT_DOC()

            ProgressBar.Value = 35
            porciento = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Borrando Trigger/Funciones " & porciento
            Label.Refresh()
            Borrar_TR_ADM_SAFACT_PorctDescFlete_BT()
            Borrar_SP_ADM_RECALCULA_FAC_BT()
            Borrar_SP_ADM_SqlTableDependency_BT()
            ProgressBar.Value = 40
            porciento = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Creando FN/TR/SP " & porciento
            Label.Refresh()
            Crear_TR_ADM_SAFACT_PorctDescFlete_BT()
            Crear_SP_ADM_RECALCULA_FAC_BT()
            Crear_SP_ADM_SqlTableDependency_BT()

            ProgressBar.Value = 45
            porciento = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Creando Vistas " & porciento
            Label.Refresh()
            Crear_Vista_eNCF_SAFACT()
            Crear_Vista_eNCF_SACOMP()
            Crear_Vista_eNCF_SAIPAVTA()
            Crear_Vista_eNCF_SAIPACOM()
            Crear_Vista_eNCF_SAITEMFAC()
            Crear_Vista_eNCF_SAITEMCOM()
            Crear_Vista_eNCF_SATAXVTA()
            Crear_Vista_eNCF_SATAXCOM()
            Crear_Vista_VW_ADM_RALVOTIA_PRINT_DOC()

            ProgressBar.Value = 50
            porciento = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Insertando Registros " & porciento
            Label.Refresh()
            ' With Form2 active, a connection record is inserted; otherwise only the version is
            ' changed. The installation and user records are inserted in both cases.
            If FormActivo(Form2) = "Activo" Then
                InsertarRegConex()
            Else
                CambiarVersion()
            End If
            InsertarRegInstal()
            InsertarRegUserSOLDANEX()

            ' The 55% stage only changes the progress text.
            ProgressBar.Value = 55
            porciento = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Creando Reportes " & porciento
            Label.Refresh()

            ProgressBar.Value = 60
            porciento = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Conectando a la nube " & porciento
            Label.Refresh()
            ' ConsultarApiSaint runs first because InsertarClienteNube reads the
            ' ApiSaintWeb.ApiSaint values it loads.
            If FormActivo(Form2) = "Activo" Then
                ApiSaintWeb.ConsultarApiSaint(My.Settings.LicenSaintClient)
                InsertarClienteNube()
                InsertarProductoNube()
                InsertarRegCNX()
            End If

            ProgressBar.Value = 65
            porciento = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Modificando Empresa " & porciento
            Label.Refresh()

            If FormActivo(Form2) = "Activo" Then
                ' The company record is changed only when the user edited TextBox5 on Form2.
                If Form2.TextBox5.Modified Then ModificarEmpConex()
            End If

            ProgressBar.Value = 70
            porciento = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Configurando Parametros " & porciento
            Label.Refresh()
            If FormActivo(Form2) = "Activo" Then
                ' Reads this station's installation row. When its Estatus is 0, the licence API is
                ' queried again and the installation record is inserted again.
                Dim Rss = MostrarInstal(Estacion)
                If Rss.Rows(0).Item("Estatus").ToString() = 0 Then
                    ApiSaintWeb.ConsultarApiSaint(My.Settings.LicenSaintClient)
                    InsertarRegInstal()
                End If
            End If
            ' Here the label shows the text that DesinstalarServ returns, not a percentage.
            Label.Text = DesinstalarServ()
            Label.Refresh()
            CrearDirectorios()
            ProgressBar.Value = 75
            porciento = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Eliminando directorios versiones anteriores " & porciento
            Label.Refresh()
            Eliminar_Directorios_Versiones_Ant()
            ProgressBar.Value = 100
            porciento = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Conexión Exitosa al " & porciento
            Label.Refresh()
            ' The controls are hidden only on success. After an exception they stay visible with
            ' the last stage's text.
            Panel.Visible = False
            Label.Visible = False
            ProgressBar.Visible = False
            SACONF.MostrarImagenEmpresa(My.Settings.CodSucu)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error Instalando", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Only calls CrearDirectorioConexiones, which Programar also calls in its first stage.
    ''' </summary>
    Public Sub CrearDirectorios()
        CrearDirectorioConexiones()
    End Sub

    ''' <summary>
    ''' Creates an empty ConexApp.udl next to the executable only when none exists, so an existing
    ''' file keeps its contents. Close releases the stream that File.Create returns.
    ''' </summary>
    Public Sub CrearDirectorioConexService()
        Dim DirConexServ As String = My.Application.Info.DirectoryPath & "\ConexApp.udl"
        If Not IO.File.Exists(DirConexServ) Then
            IO.File.Create(DirConexServ).Close()
        End If
    End Sub

    ''' <summary>
    ''' Runs only when the current version's folder exists. A version number is built from every
    ''' digit in each matching path, and all its digits are compared with IdVersion without dots.
    ''' For example, "C:\SOLDANEX\RALVOTIA_V_1.2.0" gives 120, which is deleted when IdVersion
    ''' is "1.3.0" (130). The current folder compares equal and is kept.
    ''' </summary>
    Public Sub Eliminar_Directorios_Versiones_Ant()
        ' IdVersion must reduce to digits once its dots are removed, otherwise CInt throws and the
        ' error box below is shown.
        Try
            Dim ValorVerNum As Integer = CInt(Replace(IdVersion, ".", ""))
            Dim ValorVer As String = ""
            Dim VerCarpeta As Integer = 0
            Dim NumAux As String = ""
            If IO.Directory.Exists("C:\SOLDANEX\RALVOTIA_V_" & IdVersion) Then
                ' SearchTopLevelOnly restricts the match to direct children of C:\SOLDANEX.
                For Each folder As String In My.Computer.FileSystem.GetDirectories("C:\SOLDANEX\", FileIO.SearchOption.SearchTopLevelOnly, {"*RALVOTIA_V_*"})
                    ' Each character of the full path is tested alone, so digits anywhere in the
                    ' path are joined in order.
                    For i = 0 To folder.Length - 1
                        NumAux = folder(i)
                        If Not NumAux = "" Then
                            If IsNumeric(NumAux) Then
                                ValorVer = ValorVer + NumAux
                            End If
                        End If
                    Next
                    VerCarpeta = CInt(ValorVer)
                    ' The comparison is numeric on the joined digits. For example, IdVersion
                    ' "1.10.0" gives 1100, so a folder for "1.9.9" (199) is deleted.
                    If VerCarpeta < ValorVerNum Then
                        My.Computer.FileSystem.DeleteDirectory(folder, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    End If
                    ' Cleared so that the next folder's digits start from empty instead of
                    ' appending to this one's.
                    ValorVer = ""
                Next folder
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error eliminando directorios de versiones", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Module
