-- E-invoicing settings of the tests' BDRfc_<licence>_<year> (RfcTests runs these batches on that
-- database; @svr is the SQL Server that holds branch 000's BDWeb, @smtp the mail server's port).
-- The system stays as the schema leaves it: not authorised, not demo, no licence date.
-- Flags (RfcParametros_VecRfc, 1-based): 11 = the stamping service's testing endpoint.
-- The invoice series goes on from an earlier system's: the next invoice is 1201.
UPDATE RfcParametros SET
  RfcParametros_ClaveFacManual = '0001', RfcParametros_Serie = 'A', RfcParametros_FolioRfc = 1200,
  RfcParametros_RutKey = 'C:\SierraDocs\FE\Ventas\Cer\csd_prueba.key', RfcParametros_PswKey = '12345678a',
  RfcParametros_RutCer = 'C:\SierraDocs\FE\Ventas\Cer\csd_prueba.cer', RfcParametros_NumCer = '30001000000500000001',
  RfcParametros_Num = '100', RfcParametros_Cp = '06000', RfcParametros_Mun = 'CUAUHTEMOC', RfcParametros_ClaveCiudad = 'CDMX',
  RfcParametros_SvrSmtp = '127.0.0.1', RfcParametros_CveSmtp = '', RfcParametros_SegSmtp = '1', RfcParametros_PtoSmtp = @smtp,
  RfcParametros_DeEmi = 'facturas@empresa.example', RfcParametros_PswEmi = 'clave', RfcParametros_AsuEmi = ' - Factura electronica',
  RfcParametros_MsgEmi = 'Gracias por su preferencia.', RfcParametros_Copia = '',
  RfcParametros_VecRfc = '0000000000100000000000000000000000000000000000000000000000000000000000000000000000000000000000000000',
  RfcParametros_Dom = 'AV PASEO DE LA REFORMA', RfcParametros_Col = 'CENTRO', RfcParametros_Rfc = 'PRU030201AB1',
  RfcParametros_LugExp = '06000', RfcParametros_DecIva = 16, RfcParametros_NumPac = 1,
  RfcParametros_UsuPac = 'usuario@empresa.example', RfcParametros_PswPac = 'clave-pac',
  RfcParametros_RegFis = '601', RfcParametros_ForPag = '01', RfcParametros_MetPag = 'PUE',
  RfcParametros_WebEmp = 'EMPRESA DE PRUEBA SA DE CV', RfcParametros_Tab = 3, RfcParametros_Car = 'I', RfcParametros_Ucfdi = 'G03'
 WHERE RfcParametros_ClaveParametros = '0001'
GO

INSERT INTO RfcCiudades (RfcCiudades_ClaveCiudad, RfcCiudades_Ciudad, RfcCiudades_Estado, RfcCiudades_Pais) VALUES
 ('CDMX', 'CIUDAD DE MEXICO', 'CIUDAD DE MEXICO', 'MEXICO')
GO

INSERT INTO RfcSuc (RfcSuc_Cve, RfcSuc_Nom, RfcSuc_Svr) VALUES ('000', 'MATRIZ', @svr)
GO

INSERT INTO rfcConceptos (rfcConceptos_ClaveConcepto, rfcConceptos_Descripcion, rfcConceptos_Unidad, rfcConceptos_CveSat, rfcConceptos_UniSat, rfcConceptos_CtaPred, rfcConceptos_CveSatDes, rfcConceptos_UniSatDes) VALUES
 ('0000', 'CONSUMO DE ALIMENTOS', 'SERVICIO', '90101501', 'E48', '', 'Restaurantes', 'Unidad de servicio'),
 ('0001', 'CONSUMO DE ALIMENTOS', 'SERVICIO', '90101501', 'E48', '', 'Restaurantes', 'Unidad de servicio')
GO

INSERT INTO RfcCatSat (RfcCatSat_Cve, RfcCatSat_Des) VALUES ('90101501', 'Restaurantes')
GO

INSERT INTO RfcUniSat (RfcUniSat_Cve, RfcUniSat_Des) VALUES ('E48', 'Unidad de servicio')
GO

INSERT INTO RfcIvas (RfcIvas_ClaveIva, RfcIvas_Porc) VALUES ('1', 16)
GO
