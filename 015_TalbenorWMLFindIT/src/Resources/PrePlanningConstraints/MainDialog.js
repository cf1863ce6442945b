// FindIT: the constraints search dialog. The search area is a GeoJSON polygon in the map's
// projection; Search runs it on the map's GeognoSIS session and shows the results, Discard clears it.
(function (FindIT) {
    FindIT.MainDialog = class extends Talbenor.Web.UI.DialogBase {
        constructor(config) {
            super(config);
            const labels = config.labels.mainDialog;
            this.labels = labels;
            this.state = new FindIT.StateContainer(config);
            this.resultsDialog = new FindIT.ResultsDialog(config, this.state);
            this.attributesDialog = new FindIT.AttributesDialog(config);
            this.resultsDialog.attributesDialog = this.attributesDialog;

            const help = document.createElement('p');
            help.textContent = labels.drawText;
            this.area = document.createElement('textarea');
            this.area.className = 'findit-area';
            this.area.rows = 6;
            this.area.placeholder = '{"type":"Polygon","coordinates":[[[x,y],[x,y],[x,y],[x,y]]]}';
            this.status = document.createElement('p');
            this.status.className = 'findit-status';
            const search = new FindIT.LabelledButtonControl(labels.searchButtonLabel, labels.freeHand.pressSearchText, () => this.search());
            const discard = new FindIT.LabelledButtonControl(labels.discardButtonLabel, labels.freeHand.pressDiscardText, () => this.discard());
            const snapping = new FindIT.SnappingEnabledControl(config, this.state);
            this.body.append(help, this.area, snapping.element, search.element, discard.element, this.status);
        }

        search() {
            let geometry;
            try {
                geometry = JSON.parse(this.area.value);
                if (geometry.type === 'Feature')
                    geometry = geometry.geometry;
                if (geometry.type !== 'Polygon')
                    throw new Error(geometry.type);
            } catch (e) {
                this.status.textContent = this.labels.searchFailed;
                return;
            }
            const rings = geometry.coordinates;
            const wkt = 'POLYGON(' + rings.map(ring => '(' + ring.map(p => p[0] + ' ' + p[1]).join(',') + ')').join(',') + ')';
            const xs = rings[0].map(p => p[0]);
            const ys = rings[0].map(p => p[1]);
            const bbox = [Math.min(...xs), Math.min(...ys), Math.max(...xs), Math.max(...ys)].join(',');
            this.status.textContent = this.labels.searchingText;
            this.state.session()
                .then(sessionId => this.state.post(this.config.searchEndpoint, {
                    geognosisSessionId: sessionId, geoJson: JSON.stringify(geometry), wkt: wkt,
                    epsgCode: this.state.projection, bbox: bbox, mapName: this.state.mapName
                }))
                .then(results => {
                    this.status.textContent = '';
                    this.state.results = results;
                    this.resultsDialog.show(results);
                    if (this.config.showAttributesDialog)
                        this.attributesDialog.show(results.Layers);
                })
                .catch(error => this.status.textContent = this.labels.searchFailed + ' ' + FindIT.errorText(error));
        }

        discard() {
            this.area.value = '';
            this.status.textContent = '';
            this.state.results = null;
            this.resultsDialog.close();
            this.attributesDialog.close();
        }
    };
})(['UI', 'Extension', 'FindIT'].reduce((o, name) => o[name] = o[name] || {}, window.Talbenor = window.Talbenor || {}));
