-- Creates the BI data warehouse; run on master, with {whouse_name} replaced by the warehouse's name.
CREATE DATABASE [{whouse_name}]
GO
