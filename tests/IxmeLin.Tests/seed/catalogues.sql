-- Base catalogue of the till (BDPdv) for the web service's tests: products with their top
-- categories (one-character keys) and a sub-category, sale types, tax tables, the parameters
-- row's name and version, locations, terminals, a board with its buttons and the products by
-- terminal. Other seeds may read these rows but do not change them.
USE BDPdv
GO

UPDATE PdvPrm SET PdvPrm_Version = '5.2.1', PdvPrm_NomCom = 'RESTAURANTE DE PRUEBA' WHERE PdvPrm_Cve = '0001'
GO

INSERT INTO PdvPlu (PdvPlu_Cve, PdvPlu_NomL, PdvPlu_NomC, PdvPlu_Pre1, PdvPlu_Tab, PdvPlu_Mod, PdvPlu_Pre2, PdvPlu_TabIva, PdvPlu_Vec, PdvPlu_CanPlu) VALUES
 ('1', 'BEBIDAS', 'BEBIDAS', 0, '0', '0', 0, '0', '1', 0),
 ('2', 'ALIMENTOS', 'ALIMENTOS', 0, '0', '0', 0, '0', '1', 0),
 ('10', 'REFRESCOS', 'REFRESCOS', 0, '0', '0', 0, '0', '1', 0),
 ('10001', 'REFRESCO DE COLA 355 ML', 'REFRESCO COLA', 25.50, '0', '0', 27.00, '1', '1', 1),
 ('10002', 'AGUA NATURAL 600 ML', 'AGUA', 18.00, '0', '0', 19.00, '1', '1', 1),
 ('20001', 'HAMBURGUESA SENCILLA', 'HAMBURGUESA', 89.90, '101', '1', 95.00, '1', '1', 1)
GO

INSERT INTO PdvTpo (PdvTpo_Cve, PdvTpo_Des, PdvTpo_Tab, PdvTpo_Img, PdvTpo_Let, PdvTpo_Imp, PdvTpo_Nva) VALUES
 (1, 'COMEDOR', 1, 'comedor.png', 0, '1', '0'),
 (2, 'PARA LLEVAR', 2, 'llevar.png', 1, '1', '0'),
 (3, 'A DOMICILIO', 0, NULL, 0, '0', '0')
GO

INSERT INTO PdvIva (PdvIva_Cve, PdvIva_Porc) VALUES
 ('0', 0),
 ('1', 16),
 ('2', 8)
GO

INSERT INTO PdvLoc (PdvLoc_Cve, PdvLoc_Des) VALUES ('1', 'SALON'), ('2', 'TERRAZA')
GO

-- Terminal '01' is a till and '02' a tablet; character 72 of the vector authorizes the tablet API.
INSERT INTO PdvPos (PdvPos_Cve, PdvPos_Des, PdvPos_Sta, PdvPos_Tpo, PdvPos_Vec, PdvPos_Loc, PdvPos_Ip, PdvPos_TabIni, PdvPos_TabPag, PdvPos_Url) VALUES
 ('01', 'CAJA 1', '0', 1, '0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000', '1', '127.0.0.1', '001', '002', 'http://127.0.0.1/caja1'),
 ('02', 'TABLETA 1', '0', 2, '0000000000000000000000000000000000000000000000000000000000000000000000010000000000000000000000000000', '2', '127.0.0.1', '001', '002', NULL)
GO

-- Board 001: button configuration 'e' = empty, one aspect character per button.
INSERT INTO PdvTableros (PdvTablero_Cve, PdvTablero_Img, PdvTablero_Des, PdvTablero_Aspecto, PdvTablero_Nva, PdvTablero_Pos) VALUES
 ('001', 'bebidas.png', 'TABLERO BEBIDAS', '000', '0', '00e'),
 ('002', NULL, 'TABLERO PAGOS', '0', '0', 'e')
GO

INSERT INTO Tableros (ID_tabitem, ID_tablero, ID_orden, Nom_fac_des_plu, Tex_tab_item, ID_tab_nomC, CLR_tab_item, ID_tab_des, ID_tab_table, ID_tab_image, ID_tab_letBla, ID_tab_letNeg, ID_tab_tamLet, ID_tab_imagen) VALUES
 ('0011', '001', 1, '10001', 'REFRESCO DE COLA 355 ML', 'REFRESCO COLA', 'ROJO', 'COLA', '1', 'cola.png', 1, 0, 12, 1),
 ('0012', '001', 2, '10002', 'AGUA NATURAL 600 ML', 'AGUA', 'AZUL', 'AGUA', '2', NULL, 0, 1, 14, 0),
 ('0013', '001', 3, '20001', 'HAMBURGUESA SENCILLA', 'HAMBURGUESA', 'VERDE', 'HAMBURGUESA', '3', 'burger.bmp', 0, 0, 12, 1)
GO

INSERT INTO Plu (MultiID_1A, MultiID_1B) VALUES ('01', '02')
GO
