-- The plainest data a store's database holds for Integracao to start (taltatix2005).
-- Operator login: code 1, password 123. Config.SqlServer is empty: no licence key, so the
-- licensed-integration checks stay in force as written. CData and today's Caixa are the day
-- the database file is created.

INSERT INTO Config (CodLoja, CData, SqlServer, registr2, CamGravXML, CPU, TempoPoolingIntegracao,
    PrazoMinutosEntregaAposExpedicaoIntegracao, PrazoMinutosRetirada, ProdImpComissaoNoCF,
    TransferenciaAutomaticaEntregaParaMesaCartao, NumeroInicialMesaCartaoTransferenciaAutomaticaEntrega,
    NumeroFinalMesaCartaoTransferenciaAutomaticaEntrega, NumeroAtualMesaCartaoTransferenciaAutomaticaEntrega,
    IFoodCaminhoImpressora, DataExpiracaoTokenIFoodMerchant, RefreshTokenGoomer, DataHoraUltimaProcuraPedidosCardapioWeb)
VALUES (2300, datetime('now','localtime','start of day'), '', 0, '', '', 30,
    0, 0, 0,
    'N', 0,
    0, 0,
    '', '2000-01-01 00:00:00', '', datetime('now','localtime','start of day'));

INSERT INTO Empresa (NroMaquina, Marca, NFCe, CGC, NOME, ENDER, CIDADE, FONE, ESTADO)
VALUES ('1', '', 'N', '11.222.333/0001-81', 'LOJA TESTE', 'RUA EXEMPLO, 100', 'SAO PAULO', '(11) 3000-0000', 'SP');

INSERT INTO Caixa (DataCaixa, Operad) VALUES (datetime('now','localtime','start of day'), '1');

-- Flag strings are read with Mid(x, n, 1): Util 26 exit/stop, Acesso 1 (with PermissaoLctoMesa
-- 'S') transfer to a table, Acesso 6 with Taltatix 57 cancel a delivery, Acesso 61 accept or
-- reject when a password is required.
INSERT INTO Vendas (Codigo, Nome, Senha, Acesso, Util, Taltatix, PermissaoLctoMesa, Funcao, CodLoja, Fone)
VALUES (1, 'Operador', '123',
    'XNNNNXNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNXNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNN',
    'NNNNNNNNNNNNNNNNNNNNNNNNNXNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNN',
    'NNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNXNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNN',
    'S', 'Caixa', 2300, '');
INSERT INTO Vendas (Codigo, Nome, Senha, Acesso, Util, Taltatix, PermissaoLctoMesa, Funcao, CodLoja, Fone)
VALUES (2, 'Entregador', '456', '', '', '', 'N', 'Entregador', 2300, '(11) 90000-0000');

-- Payments: CodFinalizadora is the point-of-sale tender (01 cash, 03 ticket/benefit, 05 card),
-- Codigo numbers the payments of a tender (0 the tender itself).
INSERT INTO Ticket (Codigo, Nome, Bairro, CodFinalizadora, ValorTornaDescontoNoCupomFiscal, CodFinalizadoraIFood, PagamentoOnLineIFood)
VALUES (0, 'DINHEIRO', '', '01', 'N', 'CASH', 'N'),
       (0, 'TICKET', '', '03', 'N', '', 'N'),
       (1, 'BENEFITS IFOOD', 'TICKET', '03', 'N', '', 'S'),
       (0, 'CARTAO', '', '05', 'N', '', 'N'),
       (1, 'CREDITO', '', '05', 'N', 'CREDIT', 'N'),
       (2, 'DEBITO', '', '05', 'N', 'DEBIT', 'N'),
       (3, 'PIX ONLINE', '', '05', 'N', 'PIX', 'S');

INSERT INTO Produto (Codigo, Nome, Barra, Tipo, Fiscal, PVenda, PrecoE, Finalidade, CodLoja, Cozinha, Cozinhe, Cozinhi,
    Impresso, Impresse, Impressi, UsoImp1, UsoImp2, UsoImp3, Comissao, Maior, VendaPorFracao,
    HorarioInicial1, HorarioFinal1, HorarioInicial2, HorarioFinal2)
VALUES (1, 'X-BURGUER', '', 'UNI', 'F', 25.90, 0, 'VENDA/PRODUÇAO', 2300, 'S', 'N', 'N', '1', '', '', 'P', 'P', 'P', 'S', 'N', 'NNNNN', '00:00', '23:59', '00:00', '23:59'),
       (2, 'PIZZA MUSSARELA', '', 'UNI', 'F', 49.90, 0, 'VENDA/PRODUÇAO', 2300, 'S', 'N', 'N', '1', '', '', 'P', 'P', 'P', 'S', 'N', 'NNNNN', '00:00', '23:59', '00:00', '23:59'),
       (3, 'REFRIGERANTE LATA', '7894900011517', 'UNI', 'F', 6.00, 0, 'VENDA/PRODUÇAO', 2300, 'N', 'N', 'N', '1', '', '', 'P', 'P', 'P', 'S', 'N', 'NNNNN', '00:00', '23:59', '00:00', '23:59'),
       (4, 'TAXA DE ENTREGA', '', 'UNI', 'F', 0, 0, 'VENDA', 2300, 'N', 'N', 'N', '1', '', '', 'P', 'P', 'P', 'N', 'N', 'NNNNN', '00:00', '23:59', '00:00', '23:59');

INSERT INTO Impresso (Numero, Nome, Pediaki, Status) VALUES (1, 'COZINHA', 'N', 'A');
