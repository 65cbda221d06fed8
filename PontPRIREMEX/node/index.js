// Node.js host of the bridge: loads PontPRIREMEX.dll through edge-js and calls
// ExtractFonction's AnalyseCompta, ExportFileOrListePriremex and TraitementDP on the given paths.
// Usage: node index.js accounting-file client-folder output-folder
const path = require('path');
const edge = require('edge-js');

const assemblyFile = path.join(__dirname, '..', 'src', 'bin', 'Debug', 'net48', 'PontPRIREMEX.dll');
const call = (methodName, input) => new Promise((resolve, reject) =>
  edge.func({ assemblyFile, typeName: 'PontPRIREMEX.ExtractFonction', methodName })(input, (error, result) =>
    error ? reject(error) : resolve(result)));

// An "Erreur dans ..." string is printed as it is; a record is printed as its non-empty fields.
const show = (value) => typeof value === 'string' ? value
  : JSON.stringify(Object.fromEntries(Object.entries(value).filter(([, v]) => v !== null && v !== '')));

async function main() {
  const [comptaFile, clientFolder, outputFolder] = process.argv.slice(2);
  if (!comptaFile || !clientFolder || !outputFolder) {
    console.error('Usage: node index.js accounting-file client-folder output-folder');
    process.exit(2);
  }
  const compta = path.resolve(comptaFile);
  const output = path.resolve(outputFolder) + path.sep;
  require('fs').mkdirSync(output, { recursive: true });

  console.log(`AnalyseCompta ${comptaFile}`);
  const liste = await call('AnalyseCompta', compta);
  if (liste === null) console.log('  nothing came back: not an accounting export file');
  else for (const item of Array.isArray(liste) ? liste : [liste]) console.log('  ' + show(item));

  for (const listeToExport of ['journal', 'compte', 'ecriture']) {
    const result = await call('ExportFileOrListePriremex', { ipl: compta, path: output, filePriremex: `_${listeToExport}.txt`, listeToExport });
    console.log(`ExportFileOrListePriremex ${listeToExport}: ${typeof result === 'string' ? result : result.Count + ' item(s)'}`);
    if (typeof result !== 'string') for (const item of result.LPriremex) console.log('  ' + show(item));
  }
  console.log('ExportFileOrListePriremex without a kind: ' + await call('ExportFileOrListePriremex', { ipl: compta, path: output }));

  console.log(`TraitementDP ${clientFolder}`);
  const dossiers = await call('TraitementDP', path.resolve(clientFolder));
  if (typeof dossiers === 'string') console.log('  ' + dossiers);
  else for (const dp of dossiers.LPriremex) console.log(`  ${dp.CodeDossier} | ${dp.RaisonSociale} | ${dp.Ville}`);
  console.log('TraitementDP without a path: ' + await call('TraitementDP', null));
}

main().catch((error) => { console.error(error); process.exit(1); });
