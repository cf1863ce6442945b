// FindIT: the attributes of features, a row a feature under its layer (only the identifying,
// first, attribute where the map's configuration says so).
(function (FindIT) {
    FindIT.AttributesDialog = class extends Talbenor.Web.UI.DialogBase {
        constructor(config) {
            const labels = config.labels.mainDialog.selectFeature;
            super({ id: FindIT.newDialogElement(config.id + '_attributes', config.id), title: labels.selectFeatureText });
            this.labels = labels;
            this.firstOnly = config.returnFirstAttributeOnly;
        }

        show(layers) {
            const table = document.createElement('table');
            table.className = 'findit-attributes';
            const row = (cells, tag) => {
                const tr = table.insertRow();
                for (const text of cells) {
                    const cell = document.createElement(tag);
                    cell.textContent = text;
                    tr.appendChild(cell);
                }
            };
            row([this.labels.layerColumnText, this.labels.attributeColumnText], 'th');
            for (const layer of layers) {
                for (const feature of layer.Features) {
                    const attributes = this.firstOnly ? feature.Attributes.slice(0, 1) : feature.Attributes;
                    row([layer.LayerName, attributes.map(a => a.Key + ': ' + a.Value).join('; ')], 'td');
                }
            }
            this.body.replaceChildren(layers.length ? table : this.labels.noFeaturesFoundText);
            this.open();
        }
    };
})(['UI', 'Extension', 'FindIT'].reduce((o, name) => o[name] = o[name] || {}, window.Talbenor = window.Talbenor || {}));
