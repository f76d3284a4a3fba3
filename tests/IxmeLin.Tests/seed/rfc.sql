-- Tickets of branch 000's BDWeb for the e-invoicing tests (RfcTests): ticket 000501 (two lines,
-- paid in cash) is invoiced end to end; 000502 is only checked. The ticket code adds the day's
-- date and its check digit, so the tests build it from today's date. The BDRfc rows are in
-- rfc/BDRfc.sql: that database is named after the year, so RfcTests loads them itself.
USE BDWeb
GO

INSERT INTO WebCta (WebCta_Ptr, WebCta_Fol, WebCta_Fec, WebCta_Sum, WebCta_Dsc, WebCta_Sub, WebCta_Iva, WebCta_Tot, WebCta_Pro, WebCta_Sub2, WebCta_Dsc2, WebCta_MetPag, WebCta_Loc) VALUES
 (1, '000501', GETDATE(), 250.00, 0, 250.00, 40.00, 290.00, 0, 250.00, 0, '01 Efectivo', '1'),
 (1, '000502', GETDATE(), 89.90, 0, 89.90, 14.38, 104.28, 10.00, 89.90, 0, '04 Tarjeta de credito', '1')
GO

INSERT INTO WebCdx (WebCdx_Fol, WebCdx_Reg, WebCdx_Plu, WebCdx_Des, WebCdx_Can, WebCdx_UniNet, WebCdx_Und, WebCdx_Car, WebCdx_StaSku, WebCdx_TabIva, WebCdx_PorcIva, WebCdx_Sku, WebCdx_Uni2, WebCdx_Dsc2) VALUES
 ('000501', 1, '20001', 'HAMBURGUESA SENCILLA', 2, 116.00, 'PZA', 'I', '1', '1', 16, '20001', 100.00, 0),
 ('000501', 2, '10001', 'REFRESCO DE COLA 355 ML', 1, 58.00, 'PZA', 'I', '1', '1', 16, '10001', 50.00, 0),
 ('000502', 1, '20001', 'HAMBURGUESA SENCILLA', 1, 104.28, 'PZA', 'I', '1', '1', 16, '20001', 89.90, 0)
GO

INSERT INTO WebPag (WebPag_Fol, WebPag_Reg, WebPag_Plu, WebPag_Des, WebPag_Imp) VALUES
 ('000501', 3, '01001', 'EFECTIVO', 290.00),
 ('000502', 2, '04001', 'TARJETA DE CREDITO', 114.28)
GO
