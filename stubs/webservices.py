#!/usr/bin/python3
"""Stand-in for head office's ASMX web services, for runs and tests on this machine only:
Service1 (PruebaConexion, ConvierteArchivo, RecibeArchivo) and WsDorrevio (LeerPedido,
LeerCabTraspasos, LeeDetTraspasos, ProcesaVentas, ControlCierre), answering SOAP 1.1
document/literal as SoapHttpClientProtocol sends it, with DataSets as an xs:schema followed by a
diffgr:diffgram.

Its store is a folder (--store, stubs/data/ws by default):
- Recibidos/ and Convertidos/: the files that RecibeArchivo took, before and after ConvierteArchivo.
- ProcesaVentas/ and ControlCierre/: each DataSet received, as DataSet XML.
- LeerPedido/, LeerCabTraspasos/, LeeDetTraspasos/: DataSet XML files (DataSet.WriteXml) that runs
  and tests put there. A row is answered when, for each value of the request, the row's column
  named <prefix>_Suc, _TipoPedido, _Folio or _Origen (as below) holds it.

    webservices.py [--port 8080] [--store FOLDER]
"""
import argparse, base64, glob, os, time
import xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from xml.sax.saxutils import escape

TEMPURI = '{http://tempuri.org/}'
DIFFGRAM = 'urn:schemas-microsoft-com:xml-diffgram-v1'
# The request's parameters of each reading, and the column suffix that each one is matched to.
READINGS = {
    'LeerPedido': ('dsPedidoR', {'intSucursal': 'suc', 'strTipoSuc': 'tipopedido', 'strPedido': 'folio'}),
    'LeerCabTraspasos': ('dsTraspasos', {'intSucursal': 'suc'}),
    'LeeDetTraspasos': ('dsDetTraspaso', {'intSucursal': 'suc', 'intOrigen': 'origen', 'intFolio': 'folio'}),
}


def local(tag):
    return tag.rsplit('}', 1)[-1]


def dataset_rows(element):
    """[(table, {column: text})] of a DataSet: a diffgram's, or plain DataSet XML's."""
    diffgram = element.find('{%s}diffgram' % DIFFGRAM)
    if diffgram is None:
        root = element                                     # plain DataSet XML
    elif len(diffgram):
        root = diffgram[0]
    else:
        return []                                          # an empty DataSet
    return [(local(row.tag), {local(c.tag): c.text or '' for c in row}) for row in root
            if not local(row.tag).startswith('schema')]


def dataset_xml(name, rows):
    """A DataSet as SoapHttpClientProtocol reads it: its schema, then its diffgram. Every column
    is a string."""
    tables = {}
    for table, row in rows:
        columns = tables.setdefault(table, [])
        columns.extend(c for c in row if c not in columns)
    schema = ''.join(
        '<xs:element name="%s"><xs:complexType><xs:sequence>%s</xs:sequence></xs:complexType></xs:element>'
        % (t, ''.join('<xs:element name="%s" type="xs:string" minOccurs="0" />' % c for c in cs)) for t, cs in tables.items())
    body = ''.join('<%s diffgr:id="%s%d" msdata:rowOrder="%d">%s</%s>' % (
        t, t, i + 1, i, ''.join('<%s>%s</%s>' % (c, escape(v), c) for c, v in r.items()), t) for i, (t, r) in enumerate(rows))
    return ('<%s><xs:schema id="NewDataSet" xmlns="" xmlns:xs="http://www.w3.org/2001/XMLSchema" '
            'xmlns:msdata="urn:schemas-microsoft-com:xml-msdata"><xs:element name="NewDataSet" msdata:IsDataSet="true" '
            'msdata:UseCurrentLocale="true"><xs:complexType><xs:choice minOccurs="0" maxOccurs="unbounded">%s</xs:choice>'
            '</xs:complexType></xs:element></xs:schema><diffgr:diffgram xmlns:msdata="urn:schemas-microsoft-com:xml-msdata" '
            'xmlns:diffgr="%s"><NewDataSet xmlns="">%s</NewDataSet></diffgr:diffgram></%s>' % (name, schema, DIFFGRAM, body, name))


def matches(row, wanted):
    found = False
    for column, value in row.items():
        suffix = column.rsplit('_', 1)[-1].lower()
        if suffix in wanted:
            found = True
            if value.strip() != wanted[suffix]:
                return False
    return found


class Handler(BaseHTTPRequestHandler):
    protocol_version = 'HTTP/1.1'

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get('Content-Length', 0)))
        try:
            call = ET.fromstring(body).find('{http://schemas.xmlsoap.org/soap/envelope/}Body')[0]
            operation = local(call.tag)
            args = {local(a.tag): a for a in call}
            result, extra = getattr(self, operation)(args)
            xml = '<%sResponse xmlns="http://tempuri.org/"><%sResult>%s</%sResult>%s</%sResponse>' % (
                operation, operation, escape(str(result)), operation, extra, operation)
            self.answer(200, xml)
        except Exception as e:
            self.answer(500, '<soap:Fault><faultcode>soap:Server</faultcode><faultstring>%s</faultstring></soap:Fault>' % escape(repr(e)))

    def answer(self, status, xml):
        data = ('<?xml version="1.0" encoding="utf-8"?><soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/">'
                '<soap:Body>%s</soap:Body></soap:Envelope>' % xml).encode('utf-8')
        self.send_response(status)
        self.send_header('Content-Type', 'text/xml; charset=utf-8')
        self.send_header('Content-Length', str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def folder(self, name):
        path = os.path.join(self.server.store, name)
        os.makedirs(path, exist_ok=True)
        return path

    # --- Service1 ---------------------------------------------------------------------------
    def PruebaConexion(self, args):
        return '1', ''

    def RecibeArchivo(self, args):
        data = base64.b64decode(args['f'].text or '')
        with open(os.path.join(self.folder('Recibidos'), os.path.basename(args['fileName'].text)), 'wb') as f:
            f.write(data)
        return len(data) + 1, ''

    def ConvierteArchivo(self, args):
        received = glob.glob(os.path.join(self.folder('Recibidos'), '*'))
        for path in received:
            os.replace(path, os.path.join(self.folder('Convertidos'), os.path.basename(path)))
        return len(received), ''

    # --- WsDorrevio ------------------------------------------------------------------------
    def store_dataset(self, operation, element):
        rows = dataset_rows(element)
        with open(os.path.join(self.folder(operation), '%d.xml' % time.time_ns()), 'w', encoding='utf-8') as f:
            f.write(ET.tostring(element, encoding='unicode'))
        counts = {}
        for table, row in rows:
            counts[table] = counts.get(table, 0) + 1
        folio = next((' folio ' + v for _, row in rows for c, v in row.items() if c.lower().endswith('_folio')), '')
        return 'Recibido%s: %s' % (folio, ', '.join('%s %d' % tc for tc in counts.items())), ''

    def ProcesaVentas(self, args):
        return self.store_dataset('ProcesaVentas', args['dsStruc'])

    def ControlCierre(self, args):
        return self.store_dataset('ControlCierre', args['dsCtrlCierre'])

    def reading(self, operation, args):
        name, keys = READINGS[operation]
        wanted = {suffix: args[parameter].text.strip() for parameter, suffix in keys.items()}
        rows = []
        for path in sorted(glob.glob(os.path.join(self.folder(operation), '*.xml'))):
            rows += [r for r in dataset_rows(ET.parse(path).getroot()) if matches(r[1], wanted)]
        result = 'Encontrados %d' % len(rows) if rows else 'No encontrado'
        return result, dataset_xml(name, rows)

    def LeerPedido(self, args):
        return self.reading('LeerPedido', args)

    def LeerCabTraspasos(self, args):
        return self.reading('LeerCabTraspasos', args)

    def LeeDetTraspasos(self, args):
        return self.reading('LeeDetTraspasos', args)

    def log_message(self, *args):
        pass


def main():
    here = os.path.dirname(os.path.abspath(__file__))
    parser = argparse.ArgumentParser()
    parser.add_argument('--host', default='127.0.0.1')
    parser.add_argument('--port', type=int, default=8080)
    parser.add_argument('--store', default=os.path.join(here, 'data', 'ws'))
    args = parser.parse_args()
    server = ThreadingHTTPServer((args.host, args.port), Handler)
    server.daemon_threads = True
    server.store = args.store
    server.serve_forever()


if __name__ == '__main__':
    main()
