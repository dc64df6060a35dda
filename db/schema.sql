-- The store's tables, in their plainest form: every table and column that the BLL's SQL names,
-- typed as the DTO member each one feeds. No foreign keys. The server runs with sql_mode=''.

CREATE TABLE IF NOT EXISTS Clientes (
    cod_cliente INT AUTO_INCREMENT PRIMARY KEY,
    loja INT,
    tipo VARCHAR(20),
    documento VARCHAR(20),
    nome VARCHAR(100),
    apelido VARCHAR(60),
    status INT,
    nascimento VARCHAR(20)
);

CREATE TABLE IF NOT EXISTS Contatos (
    cod_contato INT AUTO_INCREMENT PRIMARY KEY,
    loja INT,
    representante VARCHAR(100),
    email VARCHAR(100),
    telefone VARCHAR(20),
    celular VARCHAR(20),
    fax VARCHAR(20),
    cod_cliente INT,
    cod_fornecedor INT,
    cod_funcionario INT,
    status INT
);

CREATE TABLE IF NOT EXISTS Enderecos (
    cod_endereco INT AUTO_INCREMENT PRIMARY KEY,
    loja INT,
    cep INT,
    logradouro VARCHAR(100),
    numero INT,
    complemento VARCHAR(60),
    bairro VARCHAR(60),
    cidade VARCHAR(60),
    uf VARCHAR(2),
    end_tipo VARCHAR(20),
    cod_cliente INT,
    cod_fornecedor INT,
    cod_funcionario INT,
    status INT
);

CREATE TABLE IF NOT EXISTS Cores (
    cod_cor INT AUTO_INCREMENT PRIMARY KEY,
    nome VARCHAR(60)
);

CREATE TABLE IF NOT EXISTS Tamanhos (
    cod_tamanho INT AUTO_INCREMENT PRIMARY KEY,
    nome VARCHAR(60)
);

CREATE TABLE IF NOT EXISTS Complementos (
    cod_complemento INT AUTO_INCREMENT PRIMARY KEY
);

CREATE TABLE IF NOT EXISTS Formas (
    cod_forma INT AUTO_INCREMENT PRIMARY KEY,
    nome VARCHAR(60),
    taxa VARCHAR(20),
    status INT
);

CREATE TABLE IF NOT EXISTS Fornecedores (
    cod_fornecedor INT AUTO_INCREMENT PRIMARY KEY,
    tipo VARCHAR(20),
    documento VARCHAR(20),
    razao VARCHAR(100),
    fantasia VARCHAR(100),
    status INT
);

CREATE TABLE IF NOT EXISTS Funcionarios (
    cod_funcionario INT NOT NULL,
    loja INT NOT NULL,
    cpf VARCHAR(20),
    rg VARCHAR(20),
    nome VARCHAR(100),
    apelido VARCHAR(60),
    cod_cargo INT,
    salario DOUBLE,
    admissao VARCHAR(20),
    demissao VARCHAR(20),
    status INT,
    PRIMARY KEY (cod_funcionario, loja)
);

CREATE TABLE IF NOT EXISTS Cargos (
    cod_cargo INT AUTO_INCREMENT PRIMARY KEY,
    nome VARCHAR(60)
);

CREATE TABLE IF NOT EXISTS Operadores (
    cod_operador INT AUTO_INCREMENT PRIMARY KEY,
    login VARCHAR(60),
    senha VARCHAR(60),
    lembrete VARCHAR(100),
    status INT
);

CREATE TABLE IF NOT EXISTS Produtos (
    cod_produto INT AUTO_INCREMENT PRIMARY KEY,
    ref VARCHAR(20),
    barras VARCHAR(20),
    produto VARCHAR(100),
    modelo VARCHAR(100),
    unidade VARCHAR(10),
    est_minimo DOUBLE,
    est_atual DOUBLE,
    est_fisico DOUBLE,
    cod_cor INT,
    cod_tamanho INT,
    cod_complemento INT,
    tecido INT,
    ferragem INT,
    dt_cadastro DATE,
    dt_atualizacao DATE,
    custo DOUBLE,
    desconto DOUBLE,
    ipi DOUBLE,
    icms DOUBLE,
    substri DOUBLE,
    lucro DOUBLE,
    venda DOUBLE,
    cod_fornecedor INT,
    status INT,
    entrega VARCHAR(20)
);

CREATE TABLE IF NOT EXISTS Pedidos (
    cod_pedido INT AUTO_INCREMENT PRIMARY KEY,
    loja INT,
    data DATE,
    tipo INT,
    cod_cliente INT,
    total DOUBLE,
    obs VARCHAR(255),
    status INT,
    cod_funcionario INT
);

CREATE TABLE IF NOT EXISTS Movimentacao (
    cod_movi INT AUTO_INCREMENT PRIMARY KEY,
    loja INT,
    data VARCHAR(20),
    hora VARCHAR(20),
    item INT,
    cod_produto INT,
    nome_produto VARCHAR(100),
    valor_produto DOUBLE,
    desconto DOUBLE,
    qtd DOUBLE,
    total DOUBLE,
    cod_funcionario INT,
    cod_pedido INT,
    caixa INT
);

CREATE TABLE IF NOT EXISTS Vendas (
    cod_venda INT AUTO_INCREMENT PRIMARY KEY,
    loja INT,
    data VARCHAR(20),
    hora VARCHAR(20),
    pago DOUBLE,
    cod_forma INT,
    `desc` DOUBLE,
    caixa INT,
    cod_pedido INT,
    troco DOUBLE,
    cod_funcionario INT
);

CREATE TABLE IF NOT EXISTS Carrinho (
    cod_carrinho INT AUTO_INCREMENT PRIMARY KEY,
    loja INT,
    data VARCHAR(20),
    hora VARCHAR(20),
    item INT,
    cod_produto INT,
    nome_produto VARCHAR(100),
    valor_produto DOUBLE,
    desconto DOUBLE,
    qtd DOUBLE,
    total DOUBLE,
    cod_funcionario INT,
    cod_venda INT,
    caixa INT
);
