-- Sample data for tries and tests: two companies (1: accounts of 7 digits, 2: of 9), the taxes before the
-- rate change (539 output VAT 18/8/4 + exempt, 538 input VAT the same, 540 a 15% retention), a user and profile,
-- one active language, an SMTP account on 127.0.0.1:2525 (pass stored with MyDVR.Encripta: "secret"),
-- a warehouse, two articles and, in emp1, a receipt of 10 at 5 and a delivery note of 3 (stock 7, cost 5).
-- usuarios.sysclaves stays empty: no module licence keys.
INSERT INTO dticomun.oids (numero) VALUES (10000);
INSERT INTO builders.bldoids (droid, sysoid, prtoid) VALUES (1000, 1000, 1000);
INSERT INTO builders.lansys (idlan, nick, lan, keytr, isactive) VALUES (0, 'es', 'Castellano', 'es', 1), (1, 'en', 'English', 'en', 0);

INSERT INTO dticomun.svdiv (oid_div, cod_div, divisa, decimales) VALUES (1, 'EUR', 'Euro', 2);
INSERT INTO dticomun.svimp (oid_imp, oid_timp, cod_imp, impuesto) VALUES
  (101, 539, 'R18', 'IVA Repercutido General 18%'), (102, 539, 'R8', 'IVA Repercutido Reducido 8%'),
  (103, 539, 'R4', 'IVA Repercutido Superreducido 4%'), (104, 539, 'REX', 'IVA Repercutido Exento'),
  (111, 538, 'S18', 'IVA Soportado General 18%'), (112, 538, 'S8', 'IVA Soportado Reducido 8%'),
  (113, 538, 'S4', 'IVA Soportado Superreducido 4%'), (114, 538, 'SEX', 'IVA Soportado Exento'),
  (121, 540, 'IRPF15', 'Retencion IRPF 15%');
INSERT INTO dticomun.svlimp (oid_limp, oid_imp, factor, cargo_abono, orden, tipo_impuesto, recargo) VALUES
  (201, 101, 18, 1, 0, 1, 0), (202, 101, 4, 1, 1, 1, -1), (203, 102, 8, 1, 0, 1, 0), (204, 102, 1, 1, 1, 1, -1),
  (205, 103, 4, 1, 0, 1, 0), (206, 103, 1, 1, 1, 1, -1), (207, 104, 0, 1, 0, 1, 0), (208, 104, 0, 1, 1, 1, -1),
  (211, 111, 18, 1, 0, 1, 0), (212, 111, 4, 1, 1, 1, -1), (213, 112, 8, 1, 0, 1, 0), (214, 112, 1, 1, 1, 1, -1),
  (215, 113, 4, 1, 0, 1, 0), (216, 113, 1, 1, 1, 1, -1), (217, 114, 0, 1, 0, 1, 0), (218, 114, 0, 1, 1, 1, -1),
  (221, 121, 15, 1, 0, 1, 0);
INSERT INTO dticomun.svformafac (oid_formafac, codigo, formafac) VALUES (1, 'UD', 'Unidad');
INSERT INTO dticomun.svconcefac (oid_concefac, codigo, concefac) VALUES (1, 'NOR', 'Normal');
INSERT INTO dticomun.svtipocon (oid_tipocon, cod_tipocon, tipo_contador, tabla, col_tabla, tipo, tipo_doc) VALUES
  (21, 'REC', 'Recepciones', 'svdoc', 'num_doc', 'R', 'R'), (22, 'ALB', 'Albaranes', 'svdoc', 'num_doc', 'A', 'A');
INSERT INTO dticomun.svestadosdoc (oid_estado, estado) VALUES (1, 'Pendiente'), (2, 'Cerrado');
-- Directory of person 900 (e-mail and mobile lists, MyToOficce): one clean row, one with nothing usable, one mobile only.
INSERT INTO dticomun.svtdir (oid_tdir, tipo_direccion) VALUES (901, 'Principal'), (902, 'Trabajo');
INSERT INTO dticomun.svdire (oid_dire, oid_persona, oid_tdir, movil, e_mail) VALUES
  (901, 900, 901, '600123456', 'Ana ana@example.com'), (902, 900, 902, '', 'sin correo'), (903, 900, 902, '34 611222333', '');

INSERT INTO usuarios.svempr (oid_empr, cod_empr, razon_social, cif, log) VALUES
  (1, '001', 'Empresa Demo Uno S.L.', 'B00000001', 30), (2, '002', 'Empresa Demo Dos S.A.', 'A00000002', 30);
INSERT INTO usuarios.svcoem (oid_empr, cuenta, oid_div, decimales_precio, decimales_cantidad,
  oid_imp_cli, oid_imp_cli_exp, oid_imp_pro, oid_imp_pro_exp) VALUES
  (1, 7, 1, 2, 2, 101, 104, 111, 114), (2, 9, 1, 2, 2, 101, 104, 111, 114);
INSERT INTO usuarios.syscnfempresa (oid_empr, clave, opcion, valor) VALUES
  (1, 'CnfEmprPortes', 'aplicaiva', '1'), (1, 'CnfEmprPortes', 'tipoivacli', '101'), (1, 'CnfEmprPortes', 'tipoivapro', '111'),
  (1, 'txtdecbultos', 'decimales', '2'), (1, 'txtdecpeso', 'decimales', '3'), (1, 'txtdecpiezas', 'decimales', '0'),
  (1, 'txtdectasas', 'decimales', '2'), (1, 'txtdecvolumen', 'decimales', '3'),
  (2, 'txtdecbultos', 'decimales', '2'), (2, 'txtdecpeso', 'decimales', '3'), (2, 'txtdecpiezas', 'decimales', '0'),
  (2, 'txtdectasas', 'decimales', '2'), (2, 'txtdecvolumen', 'decimales', '3');
INSERT INTO usuarios.svperfil (oid_perfil, per_descripcion) VALUES (1, 'Administrador');
INSERT INTO usuarios.svusers (oid_user, oid_empr, oid_perfil, ident, correo, fecha_a, fecha_b) VALUES
  (1, 1, 1, 'admin', 'admin@localhost', '2020-01-01 00:00:00', '2999-12-31 00:00:00'),
  (1, 2, 1, 'admin', 'admin@localhost', '2020-01-01 00:00:00', '2999-12-31 00:00:00');

INSERT INTO agente.hadacom (oid_serv, tipo_serv, alias, cuenta, pass, host, port, essl, TimeOut) VALUES
  (1, 'mail', 'SMTP local', 'auditoria@localhost', 'xjhwjy', '127.0.0.1', 2525, 0, 10);

INSERT INTO emp1.svcue (oid_cue, cod_cue, cuenta, oid_tcue) VALUES
  (601, '4720000', 'H.P. IVA soportado', 563), (602, '4720100', 'H.P. IVA soportado recargo equivalencia', 563),
  (603, '4770000', 'H.P. IVA repercutido', 564), (604, '4770100', 'H.P. IVA repercutido recargo equivalencia', 564),
  (605, '4751000', 'H.P. acreedora por retenciones practicadas', 564),
  (606, '4751100', 'H.P. acreedora por retenciones IRPF profesionales', 564),
  (607, '4300001', 'Cliente de prueba', 560), (608, '4000001', 'Proveedor de prueba', 561);
INSERT INTO emp2.svcue (oid_cue, cod_cue, cuenta, oid_tcue) VALUES
  (611, '472000000', 'H.P. IVA soportado', 563), (612, '472000100', 'H.P. IVA soportado recargo equivalencia', 563),
  (613, '477000000', 'H.P. IVA repercutido', 564), (614, '477000100', 'H.P. IVA repercutido recargo equivalencia', 564),
  (615, '475100000', 'H.P. acreedora por retenciones practicadas', 564),
  (617, '430000001', 'Cliente de prueba', 560), (618, '400000001', 'Proveedor de prueba', 561);
INSERT INTO emp1.svlicu (oid_licu, oid_cue, oid_cue_cplus, oid_limp) VALUES
  (501, 603, 603, 201), (502, 604, 604, 202), (503, 603, 603, 203), (504, 604, 604, 204), (505, 603, 603, 205),
  (506, 604, 604, 206), (507, 603, 603, 207), (508, 604, 604, 208), (511, 601, 601, 211), (512, 602, 602, 212),
  (513, 601, 601, 213), (514, 602, 602, 214), (515, 601, 601, 215), (516, 602, 602, 216), (517, 601, 601, 217),
  (518, 602, 602, 218), (521, 605, 605, 221);
INSERT INTO emp2.svlicu (oid_licu, oid_cue, oid_cue_cplus, oid_limp) VALUES
  (531, 613, 613, 201), (532, 614, 614, 202), (533, 613, 613, 203), (534, 614, 614, 204), (535, 613, 613, 205),
  (536, 614, 614, 206), (541, 611, 611, 211), (542, 612, 612, 212), (543, 611, 611, 213), (544, 612, 612, 214),
  (545, 611, 611, 215), (546, 612, 612, 216), (551, 615, 615, 221);

INSERT INTO emp1.svalmacen (oid_almacen, cod_almacen, almacen) VALUES (901, 'ALM01', 'Almacen central'), (902, 'ALM02', 'Almacen secundario');
INSERT INTO emp2.svalmacen (oid_almacen, cod_almacen, almacen) VALUES (911, 'ALM01', 'Almacen central');
INSERT INTO emp1.svart (oid_art, cod_art, descripcion_art, oid_imp_cli, oid_imp_pro, precio) VALUES
  (801, 'ART001', 'Articulo general', 101, 111, 10), (802, 'ART002', 'Articulo reducido', 102, 112, 5);
INSERT INTO emp2.svart (oid_art, cod_art, descripcion_art, oid_imp_cli, oid_imp_pro, precio) VALUES
  (851, 'ART001', 'Articulo general', 101, 111, 20);
INSERT INTO emp1.svconcefacart (oid_art, oid_formafac, oid_concefac, ctrlstock) VALUES (801, 1, 1, 1), (802, 1, 1, 1);
INSERT INTO emp2.svconcefacart (oid_art, oid_formafac, oid_concefac, ctrlstock) VALUES (851, 1, 1, 1);

INSERT INTO emp1.svconta (oid_conta, cod_conta, contador, oid_tipocon, numero, tipo) VALUES
  (11, 'REC', 'Recepciones', 21, 1, 'R'), (12, 'ALB', 'Albaranes', 22, 1, 'A');
INSERT INTO emp1chan.svconta (oid_conta, cod_conta, contador, oid_tipocon, numero, tipo) VALUES
  (11, 'REC', 'Recepciones', 21, 1, 'R'), (12, 'ALB', 'Albaranes', 22, 1, 'A');
INSERT INTO emp1.svdoc (oid_doc, oid_conta, tipo_doc, num_doc, fecha_doc, fecha_mov, oid_cue) VALUES
  (1001, 11, 'R', 1, '2024-01-10 00:00:00', '2024-01-10 00:00:00', 608),
  (1002, 12, 'A', 1, '2024-01-15 00:00:00', '2024-01-15 00:00:00', 607);
INSERT INTO emp1.svldoc (oid_ldoc, oid_doc, orden_linea, oid_art, oid_ffac, oid_concefac, oid_almacen,
  cantidad, cant_presenta, precio, importe) VALUES
  (1101, 1001, 1, 801, 1, 1, 901, 10, 1, 5, 50), (1102, 1002, 1, 801, 1, 1, 901, 3, 1, 10, 30);
INSERT INTO emp1.hsffcfstock (oid_art, oid_formafac, oid_concefac, oid_almacen, stock, stock_max, precio_m_coste) VALUES
  (801, 1, 1, 901, 7, 99999999, 5);

-- Company 1's logo (a 40x20 PNG), which the PDF reports print in their header.
INSERT INTO agente.archivosdb (oid_file, tipo, nombre, tamano) VALUES (900, 'png', 'logo.png', 93);
INSERT INTO agente.partesdb (oid_file, pos, registro) VALUES (900, 0, 0x89504e470d0a1a0a0000000d49484452000000280000001408020000007024e8ec000000244944415478da6350705830208861d4e2518b472d1eb578d4e2518b472d1eb578e4580c0096f0202eab4df7ef0000000049454e44ae426082);
UPDATE usuarios.svempr SET oid_logo = 900 WHERE oid_empr = 1;
