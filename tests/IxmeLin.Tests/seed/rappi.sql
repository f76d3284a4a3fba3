-- Rappi deliveries (BDDel) for the web service's tests: the tables that the Rappi menus tool
-- creates and the back end reads, in their plain form, with its seeded domains and one store.
-- The test class points the Demo domain and the Development sign-in at the Rappi stand-in.
CREATE DATABASE BDDel
GO

USE BDDel
GO

CREATE TABLE rappiStores (
    storeId bigint NOT NULL PRIMARY KEY,
    integrationId bigint NOT NULL,
    name varchar(40) NULL,
    clientId varchar(100) NULL,
    clientSecret varchar(512) NULL,
    audience varchar(512) NULL,
    pdvServer varchar(512) NULL,
    rappiURL int NOT NULL,
    rappiAuth int NOT NULL,
    rappiAccessToken varchar(8000) NULL,
    rappiAccessTokenExpirationDate datetime NULL,
    rappiAccessTokenJSON text NULL,
    sqlTimeOut int NOT NULL DEFAULT 15
)
GO

CREATE TABLE rappiDomains (
    id int IDENTITY(0,1) NOT NULL PRIMARY KEY,
    country varchar(120) NULL,
    domainURL varchar(512) NULL
)
GO

CREATE TABLE rappiAuthDomains (
    id int IDENTITY(0,1) NOT NULL PRIMARY KEY,
    authType varchar(120) NULL,
    authURL varchar(512) NULL
)
GO

CREATE TABLE rappiStoresWebhooks (
    id int IDENTITY(0,1) NOT NULL PRIMARY KEY,
    storeId bigint NOT NULL,
    eventId int NULL,
    eventIdName varchar(60) NULL,
    url varchar(1024) NULL,
    secretKey varchar(1024) NULL,
    state varchar(100) NULL,
    lastUpdate datetime NULL DEFAULT GETUTCDATE()
)
GO

CREATE TABLE orders (
    id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    orderid varchar(20) NOT NULL,
    platform varchar(50) NOT NULL,
    storeid varchar(20) NOT NULL,
    status int NOT NULL,
    subTotal decimal(18,2) NULL,
    total decimal(18,2) NULL,
    date_UTC date NOT NULL DEFAULT GETUTCDATE(),
    createdTime varchar(30) NULL,
    acceptedTime varchar(30) NULL,
    readyTime varchar(30) NULL,
    rejectedTime varchar(30) NULL,
    rejectedReason varchar(255) NULL,
    cookingTime int NULL,
    deliveryMethod varchar(100) NULL,
    clientName varchar(255) NULL,
    clientPhone varchar(40) NULL,
    con_pdv int NULL,
    order_pdv varchar(10) NULL,
    folio_pdv int NULL,
    date_pdv date NULL,
    subtotal_pdv decimal(18,2) NULL,
    discount_pdv decimal(18,2) NULL,
    tax_pdv decimal(18,2) NULL,
    total_pdv decimal(18,2) NULL,
    terminal_pdv varchar(3) NULL,
    server_pdv varchar(5) NULL,
    cashier_pdv varchar(5) NULL,
    lastUpdate_UTC datetime NOT NULL DEFAULT GETUTCDATE(),
    orderdata varchar(max) NULL,
    orderdataoriginal varchar(max) NULL
)
GO

INSERT INTO rappiDomains (country, domainURL) VALUES ('Argentina', 'https://services.rappi.com.ar');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Brazil', 'https://services.rappi.com.br');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Chile', 'https://services.rappi.cl');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Colombia', 'https://services.rappi.com');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Costa Rica', 'https://services.rappi.co.cr');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Demo', 'https://microservices.dev.rappi.com');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Ecuador', 'https://services.rappi.com.ec');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Mexico', 'https://services.mxgrability.rappi.com');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Peru', 'https://services.rappi.pe');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Uruguay', 'https://services.rappi.com.uy');
INSERT INTO rappiAuthDomains (authType, authURL) VALUES ('Development', 'https://rests-integrations-dev.auth0.com/oauth/token');
INSERT INTO rappiAuthDomains (authType, authURL) VALUES ('Production', 'https://rests-integrations.auth0.com/oauth/token');
GO

-- Store 900 on the Demo domain (5) with the Development sign-in (0).
INSERT INTO rappiStores (storeId, integrationId, name, clientId, clientSecret, audience, pdvServer, rappiURL, rappiAuth)
VALUES (900, 900, 'Tienda Centro', 'cli-900', 'secret-900', 'rappi', '', 5, 0);
GO
