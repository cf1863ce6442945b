// FindIT admin: the form of the map's search configuration and the service settings, filled from
// the page's configuration (and from GetSearchConfigForAdmin whenever its dialog opens), saved
// through UpdateSearchConfig.
(function (Admin) {
    Admin.ManageFindITControl = class {
        constructor(config) {
            this.config = config;
            this.root = document.getElementById(config.id);
            this.mapConfig = config.mapSearchConfig || { MapName: config.mapName };
            this.serviceConfig = config.serviceConfig || {};
            this.message = document.getElementById(config.loadingContainerId);
            const buttons = document.getElementById(config.buttonsContainerId);
            for (const [text, action] of [[config.updateButtonText, () => this.save()], [config.cancelButtonText, () => this.load()]]) {
                const button = document.createElement('button');
                button.type = 'button';
                button.textContent = text;
                button.addEventListener('click', action);
                buttons.appendChild(button);
            }
            this.fill();
            const dialog = this.root.closest('.dialog');
            if (dialog)
                dialog.addEventListener('findit-open', () => this.load());
        }

        /** An input of the form, by the id the server gave it (within this control's naming container). */
        input(id) {
            return this.root.querySelector('[id="' + id + '"], [id$="_' + id + '"]');
        }

        call(method, data) {
            return fetch('ConstraintService.asmx/' + method, {
                method: 'POST',
                headers: { 'Content-Type': 'application/json; charset=utf-8' },
                body: JSON.stringify(data)
            }).then(response => response.json().then(body => {
                if (!response.ok)
                    throw new Error(body.Message);
                return body.d;
            }));
        }

        /** Reads the map's search configuration again. */
        load() {
            this.message.textContent = this.config.loadingText;
            this.call('GetSearchConfigForAdmin', { mapName: this.config.mapName })
                .then(mapConfig => {
                    this.mapConfig = mapConfig || { MapName: this.config.mapName };
                    this.fill();
                    this.message.textContent = '';
                })
                .catch(error => this.message.textContent = this.config.getSearchConfigFailedMessageText + ' ' + error.message);
        }

        fill() {
            const c = this.config, map = this.mapConfig, service = this.serviceConfig;
            const text = (id, value) => this.input(id).value = value === undefined || value === null ? '' : value;
            const check = (id, value) => this.input(id).checked = !!value;
            text(c.geognoSISUrlInputId, map.GeognosisUrl);
            text(c.swdPathInputId, map.ConstraintsSwdPath);
            text(c.tableTemplatePathInputId, map.TableTemplateFile);
            text(c.frontTemplateInputId, map.FrontTemplateFile);
            text(c.backTemplateInputId, map.BackTemplateFile);
            text(c.rowHeightInputId, map.RowHeightCoefficient);
            text(c.pageHeightInputId, map.PageHeight);
            // Shown in seconds, as its label says; kept in milliseconds.
            text(c.timeoutInputId, map.TimeoutMilliseconds === undefined ? '' : map.TimeoutMilliseconds / 1000);
            check(c.saveToDbCheckboxId, map.SaveToDB);
            check(c.showAttributesDialogCheckboxId, map.ShowAttributesDialog);
            check(c.returnFirstAttributeOnlyCheckboxId, map.ReturnFirstAttributeOnly);
            text(c.databaseConnectionDropdownId, service.ConnectionStringId);
            if (this.input(c.databaseConnectionDropdownId).selectedIndex < 0)
                this.input(c.databaseConnectionDropdownId).selectedIndex = 0;
            text(c.searchesTableInputId, service.SearchesTable);
            text(c.constraintsTableInputId, service.ConstraintsTable);
            text(c.constraintSearchEnabledPropertyId, service.ConstraintSearchEnabledProperty);
            text(c.masterMapPropertyInputId, service.MasterMapProperty);
            text(c.pingIntervalInputId, service.GeognoSisPingInterval);
            const resolutions = this.input(c.minimumSearchResolutionDropdownId);
            const found = Array.from(resolutions.options).findIndex(o => parseFloat(o.text) === service.MinimumSearchResolution);
            resolutions.selectedIndex = found < 0 ? 0 : found;
        }

        save() {
            const c = this.config;
            const value = id => this.input(id).value;
            const checked = id => this.input(id).checked;
            const resolutions = this.input(c.minimumSearchResolutionDropdownId);
            const mapSearchConfig = Object.assign({}, this.mapConfig, {
                GeognosisUrl: value(c.geognoSISUrlInputId),
                ConstraintsSwdPath: value(c.swdPathInputId),
                TableTemplateFile: value(c.tableTemplatePathInputId),
                FrontTemplateFile: value(c.frontTemplateInputId),
                BackTemplateFile: value(c.backTemplateInputId),
                RowHeightCoefficient: parseFloat(value(c.rowHeightInputId)) || 0,
                PageHeight: parseInt(value(c.pageHeightInputId), 10) || 0,
                TimeoutMilliseconds: Math.round((parseFloat(value(c.timeoutInputId)) || 0) * 1000),
                SaveToDB: checked(c.saveToDbCheckboxId),
                ShowAttributesDialog: checked(c.showAttributesDialogCheckboxId),
                ReturnFirstAttributeOnly: checked(c.returnFirstAttributeOnlyCheckboxId)
            });
            const serviceConfig = {
                ConnectionStringId: parseInt(value(c.databaseConnectionDropdownId), 10) || 0,
                SearchesTable: value(c.searchesTableInputId),
                ConstraintsTable: value(c.constraintsTableInputId),
                ConstraintSearchEnabledProperty: value(c.constraintSearchEnabledPropertyId),
                MasterMapProperty: value(c.masterMapPropertyInputId),
                MinimumSearchResolution: resolutions.selectedIndex > 0 ? parseFloat(resolutions.value) : 0,
                GeognoSisPingInterval: parseInt(value(c.pingIntervalInputId), 10) || 0
            };
            this.message.textContent = c.loadingText;
            this.call('UpdateSearchConfig', { mapSearchConfig: mapSearchConfig, serviceConfig: serviceConfig })
                .then(rows => {
                    this.mapConfig = mapSearchConfig;
                    this.serviceConfig = serviceConfig;
                    this.message.textContent = rows > 0 ? c.updateSuccessMessageText : c.updateSuccessNcMessageText;
                })
                .catch(error => this.message.textContent = c.updateFailedMessageText + ' ' + error.message);
        }
    };
})(['WML', 'FindIT', 'Controls', 'Admin'].reduce((o, name) => o[name] = o[name] || {}, window.Talbenor = window.Talbenor || {}));
