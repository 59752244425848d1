// Copies the browser libraries BraviVan needs from node_modules into src/wwwroot/lib (git-ignored), so they
// are served as _content/BraviVan/lib/... . Run by `npm ci` / `npm install` at the repository root (postinstall).
const fs = require('fs');
const path = require('path');

const modules = path.join(__dirname, '..', 'node_modules');
const lib = path.join(__dirname, 'src', 'wwwroot', 'lib');
const files = {
    'bootstrap/dist/css/bootstrap.min.css': 'bootstrap/css/bootstrap.min.css',
    'open-iconic/font/css/open-iconic-bootstrap.min.css': 'open-iconic/font/css/open-iconic-bootstrap.min.css',
    'open-iconic/font/fonts': 'open-iconic/font/fonts',
    'pell/dist/pell.min.js': 'pell/pell.min.js',
    'pell/dist/pell.min.css': 'pell/pell.min.css',
    'xml-formatter/dist/browser/xml-formatter-singleton.js': 'xml-formatter/xml-formatter-singleton.js'
};

fs.rmSync(lib, { recursive: true, force: true });
for (const [from, to] of Object.entries(files)) {
    fs.mkdirSync(path.dirname(path.join(lib, to)), { recursive: true });
    fs.cpSync(path.join(modules, from), path.join(lib, to), { recursive: true });
}
console.log('BraviVan browser libraries copied to ' + lib);
