# DingTalk and WeCom open API stand-in: a small HTTP server for the endpoints the site calls (the
# URLs of src/Book/app_data/dd_config.xml and qywx_config.xml). It keeps an app of each service and
# their users below, hands out access tokens, signs DingTalk users in (a form in place of the QR
# scan) and answers who a login code belongs to, and prints each WeCom message it accepts as one
# JSON line on stdout. Usage: python3 openapi.py PORT
import base64, hashlib, hmac, json, secrets, sys
from html import escape
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlencode, urlsplit

DINGTALK = {'appkey': 'appkey', 'appsecret': 'appsecret',
            'users': {'chenliu': '陈六', 'zhouqi': '周七', 'sunba': '孙八'}}
WECOM = {'corpid': 'ww000000', 'secrets': ['secret', 'appsecret'], 'agentid': 1000002,
         'users': ['chenliu', 'zhouqi', 'sunba']}
tokens = set()
codes = {}  # DingTalk login code -> userid, each used once


def unionid(userid):
    return 'union-' + userid


class Api(BaseHTTPRequestHandler):
    def reply(self, obj, status=200, ctype='application/json; charset=utf-8', headers=()):
        body = (obj if isinstance(obj, str) else json.dumps(obj, ensure_ascii=False)).encode()
        self.send_response(status)
        self.send_header('Content-Type', ctype)
        self.send_header('Content-Length', str(len(body)))
        for h in headers:
            self.send_header(*h)
        self.end_headers()
        self.wfile.write(body)

    def token(self):
        t = secrets.token_hex(16)
        tokens.add(t)
        return {'errcode': 0, 'errmsg': 'ok', 'access_token': t, 'expires_in': 7200}

    def login_form(self, q, error=''):
        fields = ''.join('<input type="hidden" name="%s" value="%s">' % (k, escape(q.get(k, ''))) for k in ('appid', 'state', 'redirect_uri'))
        self.reply('<!DOCTYPE html><html><head><meta charset="utf-8"><title>钉钉登录</title></head><body>'
                   '<form method="post" action="/connect/qrconnect"><h2>钉钉登录</h2><p>%s</p>%s'
                   '<p>钉钉账号：<input type="text" name="userid"> <input type="submit" name="login" value="登录"></p>'
                   '</form></body></html>' % (escape(error), fields), ctype='text/html; charset=utf-8')

    def do_GET(self):
        url = urlsplit(self.path)
        q = {k: v[0] for k, v in parse_qs(url.query).items()}
        if url.path == '/gettoken':
            ok = q.get('appkey') == DINGTALK['appkey'] and q.get('appsecret') == DINGTALK['appsecret']
            return self.reply(self.token() if ok else {'errcode': 40089, 'errmsg': 'invalid appkey or appsecret'})
        if url.path == '/cgi-bin/gettoken':
            ok = q.get('corpid') == WECOM['corpid'] and q.get('corpsecret') in WECOM['secrets']
            return self.reply(self.token() if ok else {'errcode': 40001, 'errmsg': 'invalid credential'})
        if url.path == '/connect/qrconnect':
            if q.get('appid') != DINGTALK['appkey'] or not q.get('redirect_uri'):
                return self.reply('unknown appid or no redirect_uri', 400, 'text/plain; charset=utf-8')
            return self.login_form(q)
        if url.path == '/user/getUseridByUnionid':
            if q.get('access_token') not in tokens:
                return self.reply({'errcode': 40014, 'errmsg': 'invalid access_token'})
            user = next((u for u in DINGTALK['users'] if unionid(u) == q.get('unionid')), None)
            if user is None:
                return self.reply({'errcode': 60121, 'errmsg': 'user not found'})
            return self.reply({'errcode': 0, 'errmsg': 'ok', 'contactType': 0, 'userid': user})
        self.reply({'errcode': 404, 'errmsg': 'no such api'}, 404)

    def do_POST(self):
        url = urlsplit(self.path)
        q = {k: v[0] for k, v in parse_qs(url.query).items()}
        body = self.rfile.read(int(self.headers.get('Content-Length') or 0)).decode()
        if url.path == '/connect/qrconnect':
            q = {k: v[0] for k, v in parse_qs(body).items()}
            if q.get('userid') not in DINGTALK['users']:
                return self.login_form(q, '账号不存在')
            code = secrets.token_hex(16)
            codes[code] = q['userid']
            back = q['redirect_uri'] + ('&' if '?' in q['redirect_uri'] else '?') + urlencode({'authCode': code, 'state': q.get('state', '')})
            return self.reply('', 302, 'text/plain', [('Location', back)])
        if url.path == '/sns/getuserinfo_bycode':
            sign = base64.b64encode(hmac.new(DINGTALK['appsecret'].encode(), q.get('timestamp', '').encode(), hashlib.sha256).digest()).decode()
            if q.get('accessKey') != DINGTALK['appkey'] or q.get('signature') != sign:
                return self.reply({'errcode': 853002, 'errmsg': 'invalid signature'})
            user = codes.pop(json.loads(body or '{}').get('tmp_auth_code'), None)
            if user is None:
                return self.reply({'errcode': 40078, 'errmsg': 'invalid tmp_auth_code'})
            return self.reply({'errcode': 0, 'errmsg': 'ok', 'user_info': {'nick': DINGTALK['users'][user], 'unionid': unionid(user),
                                                                           'openid': 'open-' + user, 'dingId': 'ding-' + user}})
        if url.path == '/cgi-bin/message/send':
            if q.get('access_token') not in tokens:
                return self.reply({'errcode': 40014, 'errmsg': 'invalid access_token'})
            msg = json.loads(body)
            if msg.get('agentid') != WECOM['agentid']:
                return self.reply({'errcode': 40056, 'errmsg': 'invalid agentid'})
            invalid = [u for u in msg.get('touser', '').split('|') if u not in WECOM['users']]
            print(json.dumps(msg, ensure_ascii=False), flush=True)
            return self.reply({'errcode': 0, 'errmsg': 'ok', 'invaliduser': '|'.join(invalid)})
        self.reply({'errcode': 404, 'errmsg': 'no such api'}, 404)

    def log_message(self, format, *args):
        pass


ThreadingHTTPServer(('127.0.0.1', int(sys.argv[1])), Api).serve_forever()
