-- Invoices of BDRfc_000999_2024 for the ticket-code tool's tests: two keep the folio of their ticket.
USE BDRfc_000999_2024
GO

INSERT INTO RfcFacturas (RfcFacturas_Factura, RfcFacturas_Rfc, RfcFacturas_Tipo, RfcFacturas_FolioNota) VALUES (1, 'XAXX010101000', 'F', 101)
INSERT INTO RfcFacturas (RfcFacturas_Factura, RfcFacturas_Rfc, RfcFacturas_Tipo, RfcFacturas_FolioNota) VALUES (2, 'XAXX010101000', 'F', 102)
INSERT INTO RfcFacturas (RfcFacturas_Factura, RfcFacturas_Rfc, RfcFacturas_Tipo, RfcFacturas_FolioNota) VALUES (3, 'NO TIMBRADA', 'F', 0)
GO
