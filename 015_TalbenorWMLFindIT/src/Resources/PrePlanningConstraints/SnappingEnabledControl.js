// FindIT: the snapping switch of the search area: an image that shows and turns the state's
// snapping on and off.
(function (FindIT) {
    FindIT.SnappingEnabledControl = class {
        constructor(config, state) {
            const labels = config.labels.mainDialog;
            const images = config.images.mainDialog;
            this.element = document.createElement('label');
            this.element.className = 'findit-snapping';
            const image = document.createElement('img');
            const show = () => {
                image.src = state.snapping ? images.checkBoxEnabledUrl : images.checkBoxDisabledUrl;
                image.alt = image.title = state.snapping ? labels.enabledSnappingImageText : labels.disabledSnappingImageText;
            };
            image.addEventListener('click', () => {
                state.snapping = !state.snapping;
                show();
            });
            show();
            const text = document.createElement('span');
            text.textContent = labels.freeHand ? labels.freeHand.enableSnappingLabel : '';
            this.element.append(image, text);
        }
    };
})(['UI', 'Extension', 'FindIT'].reduce((o, name) => o[name] = o[name] || {}, window.Talbenor = window.Talbenor || {}));
