-- Tickets of BDWeb for the ticket-code tool's tests: two in March 2024, one in April 2024.
USE BDWeb
GO

INSERT INTO WebCta (WebCta_Ptr, WebCta_Fol, WebCta_Fec, WebCta_Sum, WebCta_Dsc, WebCta_Sub, WebCta_Iva, WebCta_Tot, WebCta_Pro, WebCta_MetPag)
VALUES (11, '000101', '2024-03-05 13:20:00', 100, 0, 100, 16, 116, 10, 'Efectivo')
INSERT INTO WebCta (WebCta_Ptr, WebCta_Fol, WebCta_Fec, WebCta_Sum, WebCta_Dsc, WebCta_Sub, WebCta_Iva, WebCta_Tot, WebCta_Pro, WebCta_MetPag)
VALUES (12, '000102', '2024-03-12 20:05:00', 250, 50, 200, 32, 232, 0, 'Tarjeta')
INSERT INTO WebCta (WebCta_Ptr, WebCta_Fol, WebCta_Fec, WebCta_Sum, WebCta_Dsc, WebCta_Sub, WebCta_Iva, WebCta_Tot, WebCta_Pro, WebCta_MetPag)
VALUES (13, '000103', '2024-04-02 09:00:00', 50, 0, 50, 8, 58, 5, 'Efectivo')
GO

INSERT INTO WebCdx (WebCdx_Fol, WebCdx_Reg, WebCdx_Plu, WebCdx_Des, WebCdx_Can, WebCdx_UniNet) VALUES ('000101', 1, '00010', 'Cafe americano', 2, 25)
INSERT INTO WebCdx (WebCdx_Fol, WebCdx_Reg, WebCdx_Plu, WebCdx_Des, WebCdx_Can, WebCdx_UniNet) VALUES ('000101', 2, '00020', 'Pan dulce', 2, 25)
INSERT INTO WebPag (WebPag_Fol, WebPag_Reg, WebPag_Plu, WebPag_Des, WebPag_Imp) VALUES ('000101', 1, '00001', 'Efectivo', 126)
GO

INSERT INTO WebCdx (WebCdx_Fol, WebCdx_Reg, WebCdx_Plu, WebCdx_Des, WebCdx_Can, WebCdx_UniNet) VALUES ('000102', 1, '00030', 'Comida corrida', 2, 125)
INSERT INTO WebPag (WebPag_Fol, WebPag_Reg, WebPag_Plu, WebPag_Des, WebPag_Imp) VALUES ('000102', 1, '00002', 'Tarjeta', 232)
GO
