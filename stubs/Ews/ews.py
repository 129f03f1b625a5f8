# Stand-in for Microsoft Exchange Web Services, which the booking application reaches through
# Helper.SendmailViaEWS at the URL set in app_data/email.xml (ews_exchangewebservice). A small
# HTTP server on 127.0.0.1 that takes the SOAP CreateItem of a message, prints the mail (From,
# To, Subject, then the body) to its output and answers Success; anything else gets an Error.
#   python3 ews.py [port]   (default 18091)
import sys
import xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, HTTPServer

T = "{http://schemas.microsoft.com/exchange/services/2006/types}"
M = "{http://schemas.microsoft.com/exchange/services/2006/messages}"

ANSWER = """<?xml version="1.0" encoding="utf-8"?>
<soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/"><soap:Body>
<m:CreateItemResponse xmlns:m="http://schemas.microsoft.com/exchange/services/2006/messages"><m:ResponseMessages>
<m:CreateItemResponseMessage ResponseClass="{0}"><m:ResponseCode>{1}</m:ResponseCode></m:CreateItemResponseMessage>
</m:ResponseMessages></m:CreateItemResponse></soap:Body></soap:Envelope>"""


def addresses(element, path):
    return ";".join(a.text or "" for a in element.iterfind(path + "/" + T + "Mailbox/" + T + "EmailAddress"))


class Handler(BaseHTTPRequestHandler):
    def do_POST(self):
        data = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        try:
            message = ET.fromstring(data).find(".//" + M + "CreateItem/" + M + "Items/" + T + "Message")
        except ET.ParseError:
            message = None
        to = addresses(message, T + "ToRecipients") if message is not None else ""
        if to == "":
            answer = ANSWER.format("Error", "ErrorInvalidRequest")
        else:
            print("From: " + addresses(message, T + "From"))
            print("To: " + to)
            print("Subject: " + (message.findtext(T + "Subject") or ""))
            print()
            print(message.findtext(T + "Body") or "")
            print("------------ END MESSAGE", flush=True)
            answer = ANSWER.format("Success", "NoError")
        body = answer.encode("utf-8")
        self.send_response(200)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def log_message(self, format, *args):
        pass


HTTPServer(("127.0.0.1", int(sys.argv[1]) if len(sys.argv) > 1 else 18091), Handler).serve_forever()
