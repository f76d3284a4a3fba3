' Loads the invoicing configuration from the RfcParametros row with key "0001" into class-level
' fields that the rest of Rfc_Facturar reads. Columns are read by position, each inside its own
' Try, so one bad column only resets that field to a literal fallback. City, state and country
' names come from Leer_Ciudad, which is used twice through the shared fields strCveCiu, strCiuX,
' strEdoX and strPaiX. Character 43 of the flag vector mVecRfc chooses which columns supply the
' fiscal regime, payment form and payment method. Errors are logged rather than raised, and the
' connection is closed in Finally.
Option Compare Text

Imports System.Data.SqlClient

Partial Public Class Rfc_Facturar


#Region " MATRIZ"

  ''' <summary>
  ''' Must run before any code that relies on these fields. If the query returns no row, no field is
  ''' assigned here and each keeps whatever value it had before the call.
  ''' </summary>
  Private Sub Leer_Parametros()
    Try
      ' The connection string is set again on each call, and the connection is opened before the
      ' reader is created on it.
      cnnBDRFC.ConnectionString = mstrCnnBDRFC
      cnnBDRFC.Open()

      strParametros = "SELECT * FROM RfcParametros WHERE RfcParametros_ClaveParametros = " & PreparaStr("0001")
      cmdParametros = New SqlCommand(strParametros, cnnBDRFC)
      dapParametros.SelectCommand = New SqlCommand(strParametros, cnnBDRFC)
      darParametros = cmdParametros.ExecuteReader()
      ' Only the first row is read. Every access below uses a fixed column ordinal, so a change in
      ' the table's column order shifts every field.
      If darParametros.HasRows Then
        If darParametros.Read Then
          Try
            ' Each catch assigns the same fallback that is passed as the default argument, so a
            ' field ends with a known value whether the read succeeds or throws.
            mVersionFactura = darParametros.ReadStringOrEmpty(6, "000").Trim
          Catch ex As Exception
            mVersionFactura = "000"
          End Try
          Try
            modClaveFacManual = darParametros.ReadStringOrEmpty(9, "0001").Trim
          Catch ex As Exception
            modClaveFacManual = "0001"
          End Try
          Try
            modIvaIncluido = darParametros.ReadStringOrEmpty(11, "11")
          Catch ex As Exception
            modIvaIncluido = "1"
          End Try


          Try
            mFeSer = darParametros.ReadStringOrEmpty(22, "").Trim
          Catch ex As Exception
            mFeSer = ""
          End Try

          Try
            mFeRutSel = darParametros.ReadStringOrEmpty(23, "").Trim
          Catch ex As Exception
            mFeRutSel = ""
          End Try
          ' mStrSelloPath keeps the path as stored in the table. mFeRutSel is then rebuilt to
          ' point at the local Rfc\Cer folder, keeping only the last backslash segment. For
          ' example, "a\b\file" becomes mPathDocsPdv & "Rfc\Cer\file". An empty value splits into
          ' one empty element, which leaves just the folder path.
          mStrSelloPath = mFeRutSel
          Dim vecSelloPath() As String = mFeRutSel.Split("\")
          mFeRutSel = Vars.mPathDocsPdv & "Rfc\Cer\" & vecSelloPath(vecSelloPath.Length - 1)
          Try
            mFeSelPsw = darParametros.ReadStringOrEmpty(24, "").Trim
          Catch ex As Exception
            mFeSelPsw = ""
          End Try
          Try
            mFeRutCer = darParametros.ReadStringOrEmpty(25, "").Trim
          Catch ex As Exception
            mFeRutCer = ""
          End Try
          ' Same rewrite as the seal path. The stored value goes to mStrCertiPath, and mFeRutCer
          ' gets the local Rfc\Cer folder plus the file name.
          mStrCertiPath = mFeRutCer
          Dim vecPathCertificado() As String = mFeRutCer.Split("\")
          mFeRutCer = Vars.mPathDocsPdv & "Rfc\Cer\" & vecPathCertificado(vecPathCertificado.Length - 1)


          Try
            mFeNumCer = darParametros.ReadStringOrEmpty(26, "").Trim
          Catch ex As Exception
            mFeNumCer = ""
          End Try

          Try
            mfecadCer = darParametros.ReadStringOrEmpty(27, "").Trim
          Catch ex As Exception
            mfecadCer = ""
          End Try


          Try
            mFeNumApr = darParametros.ReadStringOrEmpty(28, "")
            mFeNumApr = darParametros.ReadStringOrEmpty(28, "").Trim
          Catch ex As Exception
            mFeNumApr = ""
          End Try

          Try
            mFeAnoApr = darParametros.ReadStringOrEmpty(29, "").Trim
          Catch ex As Exception
            mFeAnoApr = ""
          End Try
          Try
            modNum = darParametros.ReadStringOrEmpty(30, "").Trim
          Catch ex As Exception
            modNum = ""
          End Try

          Try
            modCodPos = darParametros.ReadStringOrEmpty(31, "").Trim
          Catch ex As Exception
            modCodPos = ""
          End Try

          Try
            modMun = darParametros.ReadStringOrEmpty(32, "").Trim
          Catch ex As Exception
            modMun = ""
          End Try

          Try
            mSvrSmtp = darParametros.ReadStringOrEmpty(34, "smtp.live.com").Trim
          Catch ex As Exception
            mSvrSmtp = "smtp.live.com"
          End Try

          Try
            mCveSmtp = darParametros.ReadStringOrEmpty(35, "").Trim
          Catch ex As Exception
            mCveSmtp = ""
          End Try

          Try
            mSegSmtp = darParametros.ReadStringOrEmpty(36, "0").Trim
          Catch ex As Exception
            mSegSmtp = "0"
          End Try
          Try
            mPtoSmtp = darParametros.ReadStringOrEmpty(37, "587").Trim
          Catch ex As Exception
            mPtoSmtp = "587"
          End Try

          Try
            mDeEmi = darParametros.ReadStringOrEmpty(38, "").Trim
          Catch ex As Exception
            mDeEmi = ""
          End Try
          Try
            mPswEmi = darParametros.ReadStringOrEmpty(39, "").Trim
          Catch ex As Exception
            mPswEmi = ""
          End Try
          Try
            mAsuEmi = darParametros.ReadStringOrEmpty(40, "").Trim
          Catch ex As Exception
            mAsuEmi = ""
          End Try
          Try
            mMsgEmi = darParametros.ReadStringOrEmpty(41, "").Trim
          Catch ex As Exception
            mMsgEmi = ""
          End Try
          'De aqui leemos la copia a imprimir
          Try
            mCopia = darParametros.ReadStringOrEmpty(42, "").Trim
          Catch ex As Exception
            mCopia = ""
          End Try

          Try
            ' The fallback is 100 "0" characters. The flag checks further down read single
            ' positions of this string, so with the fallback every flag reads as off.
            mVecRfc = darParametros.ReadStringOrEmpty(43, StrDup(100, "0")).Trim
          Catch ex As Exception
            mVecRfc = StrDup(100, "0")
          End Try
          'Matriz
          Try
            modDom = darParametros.ReadStringOrEmpty(44, "").Trim
          Catch ex As Exception
            modDom = ""
          End Try
          Try
            modCol = darParametros.ReadStringOrEmpty(45, "").Trim
          Catch ex As Exception
            modCol = ""
          End Try

          Try
            strCveCiu = darParametros.ReadStringOrEmpty(33, "").Trim
          Catch ex As Exception
            strCveCiu = ""
          End Try
          ' The outputs are cleared before the lookup, so a lookup that sets nothing leaves the
          ' head-office city, state and country empty. Without the clearing they could keep values
          ' from an earlier call.
          strCiuX = ""
          strEdoX = ""
          strPaiX = ""
          Leer_Ciudad()
          modCiu = strCiuX
          modEdo = strEdoX
          modPai = strPaiX


          Try
            modRfc = darParametros.ReadStringOrEmpty(47, "").Trim
          Catch ex As Exception
            modRfc = ""
          End Try
          Try
            mLugExp = darParametros.ReadStringOrEmpty(48, "").Trim
          Catch ex As Exception
            mLugExp = ""
          End Try
          Try
            modInteres = darParametros.ReadDecimalOrZero(49, 0)
          Catch ex As Exception
            modInteres = 0
          End Try

          Try
            modMensaje = darParametros.ReadStringOrEmpty(51, "").Trim
          Catch ex As Exception
            modMensaje = ""
          End Try

          Try
            mUrl = darParametros.ReadStringOrEmpty(56, "").Trim
          Catch ex As Exception
            mUrl = ""
          End Try
          ' modPathUrl receives the trimmed URL or, when the read fails, the empty fallback.
          modPathUrl = mUrl
          Try
            mSvrRed = darParametros.ReadStringOrEmpty(63, "").Trim
          Catch ex As Exception
            mSvrRed = ""
          End Try
          Try
            ' Both the successful read and the catch assign here, so the value read from column 11
            ' above never survives this method. modIvaIncluido always ends as column 58's value or
            ' "1".
            modIvaIncluido = darParametros.ReadStringOrEmpty(58, "1").Trim
          Catch ex As Exception
            modIvaIncluido = "1"
          End Try
          Try
            modDecIva = darParametros.ReadDecimalOrZero(59, 0)
          Catch ex As Exception
            modDecIva = 0
          End Try
          Try
            mNumPac = darParametros.ReadIntegerOrZero(60, 0)
          Catch ex As Exception
            mNumPac = 0
          End Try

          Try
            mUsuPac = darParametros.ReadStringOrEmpty(61, "").Trim
          Catch ex As Exception
            mUsuPac = ""
          End Try

          Try
            mPswPac = darParametros.ReadStringOrEmpty(62, "").Trim
          Catch ex As Exception
            mPswPac = ""
          End Try
          '**********Exportación*********
          Try
            mDomExe = darParametros.ReadStringOrEmpty(65, "").Trim
          Catch ex As Exception
            mDomExe = ""
          End Try
          Try
            mNumExe = darParametros.ReadStringOrEmpty(66, "").Trim
          Catch ex As Exception
            mNumExe = ""
          End Try
          Try
            mColExe = darParametros.ReadStringOrEmpty(67, "").Trim
          Catch ex As Exception
            mColExe = ""
          End Try
          Try
            mExpEn = darParametros.ReadStringOrEmpty(68, "").Trim
          Catch ex As Exception
            mExpEn = ""
          End Try
          'Asignamos la Clave de Ciudad de Exportacion
          strCveCiu = mExpEn
          strCiuX = ""
          strEdoX = ""
          strPaiX = ""
          Leer_Ciudad()
          mCiuExe = strCiuX
          mEdoExe = strEdoX
          mPaiExe = strPaiX

          Try
            mCpExe = darParametros.ReadStringOrEmpty(69, "").Trim
          Catch ex As Exception
            mCpExe = ""
          End Try
          Try
            mMunExe = darParametros.ReadStringOrEmpty(70, "").Trim
          Catch ex As Exception
            mMunExe = ""
          End Try
          'Para el Vector del Rfc (43).  --- "RFC"
          ' Verificamos si la facturacion es Extendida
          If Mid(mVecRfc, 43, 1) = "1" Then
            'Parametros adicionales para la factura Extendida.
            Try
              ' In extended mode these three codes are read as integers from columns 71 to 73. The
              ' string fields mRegFis, mForPag and mMetPag are filled later, from columns 91 to
              ' 93.
              intRegFis = darParametros.ReadIntegerOrZero(71, 0)
            Catch ex As Exception
              intRegFis = 0
            End Try
            Try
              intForPag = darParametros.ReadIntegerOrZero(72, 0)
            Catch ex As Exception
              intForPag = 0
            End Try
            Try
              intMetPag = darParametros.ReadIntegerOrZero(73, 0)
            Catch ex As Exception
              intMetPag = 0
            End Try
          Else 'No va por Factura Extendida
            ' In the non-extended branch the codes come as strings from columns 74 to 76.
            ' Asignar_mMetPagDes is called only on this path, after mMetPag is set.
            Try
              mRegFis = darParametros.ReadStringOrEmpty(74, "").Trim
            Catch ex As Exception
              mRegFis = ""
            End Try
            Try
              mForPag = darParametros.ReadStringOrEmpty(75, "").Trim
            Catch ex As Exception
              mForPag = ""
            End Try
            Try
              mMetPag = darParametros.ReadStringOrEmpty(76, "").Trim
            Catch ex As Exception
              mMetPag = ""
            End Try
            Asignar_mMetPagDes()
          End If
          Try
            ' The fallback for this decimal is 1 rather than 0, both as the default argument and
            ' in the catch.
            modTca = darParametros.ReadDecimalOrZero(77, 1)
          Catch ex As Exception
            modTca = 1
          End Try
          Try
            mUltCli = darParametros.ReadIntegerOrZero(78, 1)
          Catch ex As Exception
            mUltCli = 1
          End Try
          Try
            modNombreEmpresa = darParametros.ReadStringOrEmpty(79, "").Trim
          Catch ex As Exception
            modNombreEmpresa = ""
          End Try
          Try
            mSisAut = darParametros.ReadStringOrEmpty(80, "0")
          Catch ex As Exception
            mSisAut = "0"
          End Try
          Try
            mSisDem = darParametros.ReadStringOrEmpty(81, "0")
          Catch ex As Exception
            mSisDem = "0"
          End Try
          Try
            ' The default argument is Date.Now, but the catch falls back to Today.Date, which is
            ' today's date with a zero time.
            mdatFecOpe = darParametros.ReadDateTimeOr19000101(82, Date.Now)
          Catch ex As Exception
            mdatFecOpe = Today.Date
          End Try
          Try
            mTab = darParametros.ReadIntegerOrZero(83, 3)
          Catch ex As Exception
            mTab = 3
          End Try
          Try
            mCar = darParametros.ReadStringOrEmpty(84, "")
          Catch ex As Exception
            mCar = ""
          End Try

          ' The flag is tested a second time because these columns are read after the shared ones
          ' above. In extended mode this block overwrites mRegFis, mForPag and mMetPag from
          ' columns 91 to 93.
          If Mid(mVecRfc, 43, 1) = "1" Then
            Try
              mRegFis2 = darParametros.ReadStringOrEmpty(91, "").Trim
            Catch ex As Exception
              mRegFis2 = ""
            End Try
            ' Only the first three characters are kept, so "ABC-rest" becomes "ABC". mMetPag and
            ' mUsoCfdi are cut the same way, while mForPag takes the whole string.
            mRegFis = Mid(mRegFis2, 1, 3)
            Try
              mForPag2 = darParametros.ReadStringOrEmpty(92, "").Trim
            Catch ex As Exception
              mForPag2 = ""
            End Try
            mForPag = mForPag2
            Try
              mMetPag2 = darParametros.ReadStringOrEmpty(93, "").Trim
            Catch ex As Exception
              mMetPag2 = ""
            End Try
            mMetPag = Mid(mMetPag2, 1, 3)
            Try
              mUsoCfdi2 = darParametros.ReadStringOrEmpty(94, "").Trim
            Catch ex As Exception
              mUsoCfdi2 = ""
            End Try
            mUsoCfdi = Mid(mUsoCfdi2, 1, 3)

            Try
              mRfcPac = darParametros.ReadStringOrEmpty(95, "").Trim
            Catch ex As Exception
              mRfcPac = ""
            End Try

            Try
              ' mintDias and decTasaIsrResico are assigned only in extended mode. Otherwise they
              ' keep their previous values.
              mintDias = darParametros.ReadIntegerOrZero(97, 29)
            Catch ex As Exception
              mintDias = 29
            End Try


            Try
              decTasaIsrResico = darParametros.ReadDecimalOrZero(106, 1.25D)
            Catch ex As Exception
              decTasaIsrResico = 1.25D
            End Try

          End If
        End If
      End If

      ' The command and reader are released here only on the success path. If an exception occurs,
      ' control skips these lines and only the Finally block runs.
      cmdParametros.Dispose()
      darParametros.Close()

      dapParametros.Dispose()

    Catch ex As Exception
      ' The exception is logged with the session GUID and IP and is not rethrown. Callers continue
      ' with whatever fields were assigned before the failure.
      SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Leer Parametros: " & ex.Message.ToString, False, Nothing)
    Finally
      ' Runs on both success and failure, so the connection opened above is always closed once
      ' this method ends.
      cnnBDRFC.Close()
    End Try

  End Sub

#End Region


End Class
