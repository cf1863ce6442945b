// FindIT: the state of a search: the map it runs on, the GeognoSIS session (created, then kept
// alive by a ping every pingIntervalMs), and the last results; and the calls to ConstraintService.
(function (FindIT) {
    FindIT.StateContainer = class {
        constructor(config) {
            this.config = config;
            const map = document.getElementById(config.mapId);
            this.mapName = map ? map.dataset.mapName : '';
            this.projection = map ? map.dataset.projection : '';
            this.sessionId = '';
            this.results = null;
            this.snapping = false;
            this.timer = null;
        }

        /** Calls a JSON web method; gives its answer (the "d" of the reply). */
        post(endpoint, data, options) {
            return axios.post(endpoint, data, options).then(response => response.data.d);
        }

        /** A live session: a new one at first, else the current one pinged (or made anew by the server). */
        session() {
            const call = this.sessionId
                ? this.post(this.config.pingSessionEndpoint, { sessionId: this.sessionId, mapName: this.mapName })
                : this.post(this.config.createSessionEndpoint, { mapName: this.mapName });
            return call.then(id => {
                this.sessionId = id;
                if (!this.timer && this.config.pingIntervalMs > 0)
                    this.timer = setInterval(() => this.session().catch(() => this.stop()), this.config.pingIntervalMs);
                return id;
            });
        }

        stop() {
            clearInterval(this.timer);
            this.timer = null;
        }
    };

    /** The text of a failed call: the server's message where it sent one. */
    FindIT.errorText = function (error) {
        const data = error.response && error.response.data;
        return (data && data.Message) || error.message || String(error);
    };
})(['UI', 'Extension', 'FindIT'].reduce((o, name) => o[name] = o[name] || {}, window.Talbenor = window.Talbenor || {}));
