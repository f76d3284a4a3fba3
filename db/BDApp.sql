-- Database: BDApp
-- Data of the customers' app as far as the back end uses it: only the tables and columns that
-- the code names (the rows are deleted by the web service and shown in a grid). No seed data.

CREATE DATABASE BDApp
GO

USE BDApp
GO

CREATE TABLE users (
    id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    email nvarchar(256) NULL
)
GO

CREATE TABLE giftcard (
    card_number nvarchar(30) NOT NULL PRIMARY KEY
)
GO

CREATE TABLE rewards_card (
    card_number nvarchar(30) NOT NULL PRIMARY KEY
)
GO
