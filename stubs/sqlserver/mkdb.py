# Stand-in for creating an ERP company database on SQL Server: creates the database named by
# the argument (if missing) through the T-SQL replacement and runs erp_schema.sql in it.
#   /usr/bin/python3 stubs/sqlserver/mkdb.py EMPRESA      (the servers must be running: start.sh)
import os, re, sys
sys.dont_write_bytecode = True
sys.path.insert(0, os.path.dirname(os.path.abspath(__file__)))
import tsql
from tds_server import pgconnect

name = sys.argv[1]
s = tsql.Session(pgconnect, 'master', 'sa')
if s.q("SELECT 1 FROM sys.dbs WHERE name = %s" % tsql.lit(name), True):
    sys.exit(0)
script = open(os.path.join(os.path.dirname(os.path.abspath(__file__)), 'erp_schema.sql'), encoding='utf-8').read()
failed = False
for sql in ['CREATE DATABASE [%s]' % name.replace(']', ']]'), 'USE [%s]' % name.replace(']', ']]')] + \
        re.split(r'^\s*GO\s*$', script, flags=re.M | re.I):
    for ev in s.batch(sql):
        if ev[0] == 'error':
            print('error %s: %s' % (ev[1], ev[2]), file=sys.stderr)
            failed = True
sys.exit(1 if failed else 0)
