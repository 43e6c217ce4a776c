// Stand-in for the SMTP server FrmSendEmail sends to: smtp-server on 127.0.0.1, STARTTLS on a
// certificate made at start with openssl, AUTH against a logins file read at each attempt, and
// each message received written as a file.
//   node server.js <folder> <logins file> [port]
// <folder> gets cert.pem and key.pem, and one N.eml a message.
const fs = require('fs');
const path = require('path');
const { execFileSync } = require('child_process');
const { SMTPServer } = require('smtp-server');

const [folder, loginsFile, port = '25'] = process.argv.slice(2);
fs.mkdirSync(folder, { recursive: true });
const keyFile = path.join(folder, 'key.pem');
const certFile = path.join(folder, 'cert.pem');
execFileSync('openssl', ['req', '-x509', '-newkey', 'rsa:2048', '-nodes', '-days', '2',
  '-keyout', keyFile, '-out', certFile, '-subj', '/CN=127.0.0.1'], { stdio: 'ignore' });

function loginAccepted(user, password) {
  return fs.readFileSync(loginsFile, 'utf8').split('\n')
    .map((line) => line.trim().split(/\s+/))
    .some(([u, p]) => u && !u.startsWith('#') && u === user && p === password);
}

let received = 0;
const server = new SMTPServer({
  key: fs.readFileSync(keyFile),
  cert: fs.readFileSync(certFile),
  authMethods: ['PLAIN', 'LOGIN'],
  // Mono's SmtpClient speaks TLS 1.0, whose signatures OpenSSL refuses above security level 0.
  ciphers: 'DEFAULT@SECLEVEL=0',
  onAuth(auth, session, callback) {
    if (loginAccepted(auth.username, auth.password)) return callback(null, { user: auth.username });
    return callback(new Error('Invalid username or password'));
  },
  onData(stream, session, callback) {
    const chunks = [];
    stream.on('data', (c) => chunks.push(c));
    stream.on('end', () => {
      received += 1;
      fs.writeFileSync(path.join(folder, `${received}.eml`), Buffer.concat(chunks));
      callback();
    });
  },
});
server.on('error', (err) => console.error(err.message));
server.listen(Number(port), '127.0.0.1', () => console.log(`SMTP stand-in listening on 127.0.0.1:${port}`));
