-- Data of the SQL Server stand-in's new database: this store's company and branch.
insert into r_tienda (T_Empresa, T_Suc) values (1, 25);
