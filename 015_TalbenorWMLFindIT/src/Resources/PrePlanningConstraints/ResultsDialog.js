// FindIT: the results of a search: its date, polygon and count, each layer's features (by their
// identifying attribute, each with a button that shows all of its attributes), and the PDF report.
(function (FindIT) {
    /** A dialog of its own, made last beside the given dialog (so it shows above those before it). */
    FindIT.newDialogElement = function (id, beside) {
        const element = document.createElement('div');
        element.id = id;
        document.getElementById(beside).parentNode.appendChild(element);
        return element.id;
    };

    FindIT.ResultsDialog = class extends Talbenor.Web.UI.DialogBase {
        constructor(config, state) {
            const labels = config.labels.resultsDialog;
            super({ id: FindIT.newDialogElement(config.id + '_results', config.id), title: labels.resultsDialogTitle });
            this.mainConfig = config;
            this.labels = labels;
            this.state = state;
        }

        show(results) {
            const labels = this.labels;
            const line = (title, value) => {
                const p = document.createElement('p');
                p.textContent = title + (value === undefined ? '' : ': ' + value);
                return p;
            };
            this.body.replaceChildren(
                line(labels.searchDateTimeTitle, results.ProxySearchDateTime),
                line(labels.polygonIdTitle, results.PolygonId || labels.noSearchId),
                line(labels.resultCountText + results.TotalFeatures));
            if (!results.Layers.length)
                this.body.append(line(labels.noResults));
            for (const layer of results.Layers) {
                const heading = document.createElement('h4');
                heading.textContent = layer.LayerName + ' (' + layer.Features.length + ')';
                const list = document.createElement('ul');
                for (const feature of layer.Features) {
                    const item = document.createElement('li');
                    const id = feature.Attributes[0] || { Key: '', Value: '' };
                    item.textContent = id.Key + ': ' + id.Value + ' ';
                    const button = document.createElement('button');
                    button.type = 'button';
                    button.textContent = labels.showButtonText;
                    button.addEventListener('click', () => this.attributesDialog.show([{ LayerName: layer.LayerName, Features: [feature] }]));
                    item.appendChild(button);
                    list.appendChild(item);
                }
                this.body.append(heading, list);
            }
            this.pdfStatus = line('');
            const pdf = document.createElement('a');
            pdf.href = '#';
            pdf.textContent = labels.downloadPdfLink;
            pdf.addEventListener('click', e => {
                e.preventDefault();
                this.downloadPdf(results);
            });
            this.body.append(line(labels.endOfResultsNotice), pdf, this.pdfStatus, line(labels.copyrightStatement));
            this.open();
        }

        /** Asks for the report of the search and saves it under the name the server gives. */
        downloadPdf(results) {
            this.pdfStatus.textContent = this.labels.creatingPdfText;
            axios.post(this.mainConfig.getPdfEndpoint, { id: results.SearchID, mapName: this.state.mapName, contextImage: null }, { responseType: 'blob' })
                .then(response => {
                    const name = /filename="([^"]+)"/.exec(response.headers['content-disposition'] || '');
                    const link = document.createElement('a');
                    link.href = URL.createObjectURL(response.data);
                    link.download = name ? name[1] : this.labels.filePrefix + '.pdf';
                    document.body.appendChild(link);
                    link.click();
                    link.remove();
                    this.pdfStatus.textContent = '';
                })
                .catch(error => this.pdfStatus.textContent = this.labels.errorDownloadingPdf + ' ' + FindIT.errorText(error));
        }
    };
})(['UI', 'Extension', 'FindIT'].reduce((o, name) => o[name] = o[name] || {}, window.Talbenor = window.Talbenor || {}));
