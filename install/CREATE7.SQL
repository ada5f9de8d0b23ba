-- Nueva empresa ##EMPRESA##: la base de datos se crea al restaurar la empresa vacía (VACIASQL.bak)
-- con sus ficheros en ##PATH##. Se ejecuta en el servidor, fuera de cualquier base de datos.
USE master
